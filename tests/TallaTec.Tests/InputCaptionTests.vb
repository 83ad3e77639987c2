Imports System.Drawing
Imports System.Threading
Imports TallaTec

''' <summary>
''' Job C6: captions from the caller's resource assembly (R_ResourceId) and from the message
''' resources, R_FontType fonts, the localized R_RadMessageBox, and R_DateTimeFormat on the
''' cultures the library sets.
''' </summary>
Public Class InputCaptionTests
    Implements IDisposable

    Private ReadOnly _oCulture As SessionCulture

    Public Sub New()
        TestSession.InitGlobals()
        _oCulture = New SessionCulture(R_Common.eCulture.English, "en-US")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _oCulture.Dispose()
    End Sub

    <Fact>
    Public Sub C6_CaptionsFontsAndMessageBoxOfAForm()
        CallerResources.Register()
        Using loForm As New InputJobForm()
            Dim loLabel = loForm.Place(New R_RadLabel(), Sub(t)
                                                             t.Text = "Code"
                                                             t.R_ResourceId = "lblCustomerCode"
                                                             t.R_FontType = R_FontTypeEnumeration.eFontType.Header
                                                         End Sub)
            Dim loPost = loForm.Place(New R_RadButton(), Sub(t)
                                                             t.Text = "Post"
                                                             t.R_ResourceId = "btnPost"
                                                             t.R_FontType = R_FontTypeEnumeration.eFontType.Caption
                                                         End Sub)
            Dim loNote = loForm.Place(New R_RadLabel(), Sub(t)
                                                            t.Text = "Note"
                                                            t.R_FontType = R_FontTypeEnumeration.eFontType.Notes
                                                        End Sub)
            Dim loSave = loForm.Place(New R_Save(), Sub(t)
                                                        t.Text = "Save"
                                                        t.R_Text = R_eText.R_TextSave.SaveAsDraft
                                                    End Sub)
            Dim loOwn = loForm.Place(New R_Edit(), Sub(t)
                                                       t.Text = "Edit"
                                                       t.R_OverrideText = True
                                                       t.R_ResourceIdMenu = "btnPost"
                                                   End Sub)
            loForm.Open()

            ' Captions: the caller's "<namespace>Resources" assembly, and the menu text of the messages.
            Assert.Equal("Customer code", loLabel.Text)
            Assert.Equal("Post invoice", loPost.Text)
            Assert.Equal("Note", loNote.Text)
            Assert.Equal("Save as Draft", loSave.Text)
            ' A data button with its own text takes it from the caller's resources by its id.
            Assert.Equal("Post invoice", loOwn.Text)

            ' Fonts by R_FontType: buttons bold, Notes italic.
            Assert.Equal({18.0F, 12.0F, 9.0F}, {loLabel.Font.Size, loPost.Font.Size, loNote.Font.Size})
            Assert.Equal({FontStyle.Regular, FontStyle.Bold, FontStyle.Italic}, {loLabel.Font.Style, loPost.Font.Style, loNote.Font.Style})

            ' The message box takes its button texts from R_RadMessageBoxLocalization.
            Dim laButtons As New List(Of String)
            Dim lcCaption As String = Nothing
            Using loModal As New Modal(Function(f)
                                           Dim loBox = TryCast(f, Telerik.WinControls.RadMessageBoxForm)
                                           If loBox Is Nothing Then Return False
                                           lcCaption = loBox.Text
                                           laButtons.AddRange(loBox.Buttons.Select(Function(b) b.Text))
                                           loBox.Buttons.First(Function(b) b.DialogResult = DialogResult.No).PerformClick()
                                           Return True
                                       End Function)
                Assert.Equal(DialogResult.No, R_RadMessageBox.Show("Post the invoice?", "Post", MessageBoxButtons.YesNo))
            End Using
            Assert.Equal("Post", lcCaption)
            Assert.Equal({"Yes", "No"}, laButtons.ToArray())
            Assert.IsType(Of R_RadMessageBoxLocalization)(Telerik.WinControls.RadMessageLocalizationProvider.CurrentProvider)
            Assert.Equal("Yes", Telerik.WinControls.RadMessageLocalizationProvider.CurrentProvider.GetLocalizedString(Telerik.WinControls.RadMessageStringID.YesButton))
        End Using
    End Sub

    <Fact>
    Public Sub C6_DateAndTimePatternsOfTheLibraryCultures()
        Try
            Using New SessionCulture(R_Common.eCulture.Indonesian, "id-ID")
                Dim loFormat = Thread.CurrentThread.CurrentCulture.DateTimeFormat
                R_DateTimeFormat.R_GetFormatDateEnum(loFormat.ShortDatePattern)
                Assert.Equal(R_DateOrder.DayMonthYear, R_DateTimeFormat.R_OrderFormat)
                Assert.Equal(R_DateSeparator.Slash, R_DateTimeFormat.R_SeparatorFormat)
                Assert.Equal(R_DayFormat.LeadingZeroNumericDay, R_DateTimeFormat.R_DayEnum)
                R_DateTimeFormat.R_GetFormatTimeEnum(loFormat.ShortTimePattern)
                Assert.Equal(R_HourFormat.LeadingZeroNumericHour, R_DateTimeFormat.R_HourEnum)
                Assert.Equal(R_TimeBaseFormat.FullDay, R_DateTimeFormat.R_TimeBaseEnum)
            End Using

            Using New SessionCulture(R_Common.eCulture.Japanese, "ja-JP")
                Dim loFormat = Thread.CurrentThread.CurrentCulture.DateTimeFormat
                R_DateTimeFormat.R_GetFormatDateEnum(loFormat.ShortDatePattern)
                Assert.Equal(R_DateOrder.YearMonthDay, R_DateTimeFormat.R_OrderFormat)
                Assert.Equal(R_DateSeparator.Slash, R_DateTimeFormat.R_SeparatorFormat)
                Assert.Equal(R_YearFormat.LongYear, R_DateTimeFormat.R_YearEnum)
                R_DateTimeFormat.R_GetFormatTimeEnum(loFormat.ShortTimePattern)
                Assert.Equal(R_HourFormat.NumericHour, R_DateTimeFormat.R_HourEnum)
                Assert.Equal(R_TimeBaseFormat.FullDay, R_DateTimeFormat.R_TimeBaseEnum)
            End Using

            ' Every pattern of the catalogue reads back in its own order, separator and clock.
            For Each loPattern In R_DateTimeFormat.R_GetAvailableShortDateFormat()
                Dim lcFormat As String = loPattern.OFORMAT
                R_DateTimeFormat.R_GetFormatDateEnum(lcFormat)
                Dim lcOrder As String = New String(lcFormat.Where(Function(c) "dMy".Contains(c)).Distinct().ToArray())
                Dim leOrder = If(lcOrder = "dMy", R_DateOrder.DayMonthYear, If(lcOrder = "Mdy", R_DateOrder.MonthDayYear, R_DateOrder.YearMonthDay))
                Assert.True(leOrder = R_DateTimeFormat.R_OrderFormat, lcFormat)
                Assert.True(If(lcFormat.Contains("-"), R_DateSeparator.Hyphen, R_DateSeparator.Slash) = R_DateTimeFormat.R_SeparatorFormat, lcFormat)
            Next
            For Each loPattern In R_DateTimeFormat.R_GetAvailableShortTimeFormat()
                R_DateTimeFormat.R_GetFormatTimeEnum(loPattern.OFORMAT)
                Assert.True(If(loPattern.OFORMAT.Contains("tt"), R_TimeBaseFormat.HalfDay, R_TimeBaseFormat.FullDay) = R_DateTimeFormat.R_TimeBaseEnum, loPattern.OFORMAT)
            Next
        Finally
            ' Back to the statics' first values.
            R_DateTimeFormat.R_GetFormatDateEnum("dd-MM-yyyy")
            R_DateTimeFormat.R_GetFormatTimeEnum("hh:mm tt")
        End Try
    End Sub

End Class
