Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports TallaTec
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Layouts

''' <summary>
''' Jobs C1-C5: the input controls on a form derived from R_FormBase, typed into and left as a
''' user does (window messages to the hosted text box, focus moved on).
''' </summary>
Public Class InputJobTests
    Implements IDisposable

    Private ReadOnly _oCulture As SessionCulture

    ' The session cultures are the thread's: each test sets en-US on its own thread.
    Public Sub New()
        TestSession.InitGlobals()
        _oCulture = New SessionCulture(R_Common.eCulture.English, "en-US")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _oCulture.Dispose()
    End Sub

    Private Shared Function Hosted(ByVal poControl As Control) As TextBox
        Return poControl.Controls.OfType(Of TextBox)().First()
    End Function

    <Fact>
    Public Sub C1_TextBoxTakesTheTextRules()
        Using loForm As New InputJobForm()
            Dim loName = loForm.Place(New R_RadTextBox(), Sub(t)
                                                              t.Name = "txtName"
                                                              t.R_UDT = "Name"
                                                              t.R_IsSingleByte = True
                                                          End Sub)
            Dim loNote = loForm.Place(New R_RadTextBox(), Sub(t)
                                                              t.Name = "txtNote"
                                                              t.R_AllowSingleQuote = True
                                                          End Sub)
            loForm.Open()
            Assert.Equal(R_UserDefineTypeEnumeration.Name, loName.MaxLength)

            Enter(loName)
            TypeText(Hosted(loName), "O'Brien")
            Assert.Equal("OBrien", loName.Text)
            Enter(loNote)
            TypeText(Hosted(loNote), "O'Brien")
            Assert.Equal("O'Brien", loNote.Text)

            ' Non-ASCII text is refused when the box is left; ASCII text passes.
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                Enter(loName)
                Hosted(loName).Text = "Müller"
                Leave(loForm.Other)
                Assert.Equal({"This field must fill with character."}, loModal.Texts.ToArray())
                Assert.False(loForm.Other.Focused)

                Hosted(loName).Text = "Muller"
                Leave(loForm.Other)
                Assert.Single(loModal.Texts)
                Assert.True(loForm.Other.Focused)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C1_AutoCompleteBoxTakesTheSameRules()
        Using loForm As New InputJobForm()
            Dim loBox = loForm.Place(New R_RadAutoCompleteBox(), Sub(t) t.R_IsSingleByte = True)
            loForm.Open()
            Enter(loBox)
            TypeText(Hosted(loBox), "it's")
            Assert.Equal("its", loBox.Text)
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                Hosted(loBox).Text = "日本"
                Leave(loForm.Other)
                Assert.Equal({"This field must fill with character."}, loModal.Texts.ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C2_PasswordShowsOnlyWhileTheEyeIsPressed()
        Using loForm As New InputJobForm()
            Dim loBox = loForm.Place(New R_RadPasswordBox(), Sub(t) t.Name = "txtPassword")
            loForm.Open()
            Dim loEye = loBox.TextBoxElement.Children.OfType(Of DockLayoutPanel)().Single().Children.OfType(Of RadButtonElement)().Single()
            Dim loEyeButton = loBox.Controls.Cast(Of Control)().Single(Function(c) Not TypeOf c Is TextBox)
            Assert.Null(loEye.Image)

            Enter(loBox)
            TypeText(Hosted(loBox), "s3cret")
            Assert.Equal("s3cret", loBox.Text)
            Assert.Equal("•"c, Hosted(loBox).PasswordChar)
            Assert.NotNull(loEye.Image)

            Mouse(loEyeButton, True)
            Assert.Equal(ChrW(0), Hosted(loBox).PasswordChar)
            Mouse(loEyeButton, False)
            Assert.Equal("•"c, Hosted(loBox).PasswordChar)

            Hosted(loBox).Text = ""
            Assert.Null(loEye.Image)
        End Using
    End Sub

    <Fact>
    Public Sub C3_AmountInACommaDecimalCulture()
        Using New SessionCulture(R_Common.eCulture.Indonesian, "id-ID")
            Using loForm As New InputJobForm()
                Dim loAmount = loForm.Place(New R_RadMaskedEditBox(), Sub(t)
                                                                          t.Name = "txtAmount"
                                                                          t.R_MaximumDigit = 6
                                                                      End Sub)
                loForm.Open()
                Assert.Equal("n2", loAmount.Mask)
                Assert.IsType(Of R_NumericMaskTextBoxProvider)(loAmount.MaskedEditBoxElement.Provider)

                Enter(loAmount)
                Hosted(loAmount).SelectAll()
                TypeText(Hosted(loAmount), "1234567,5")
                Assert.Equal("123456,5", loAmount.Text)
                Leave(loForm.Other)
                Assert.Equal(123456.5D, loAmount.Value)
                Assert.Equal("123.456,50", loAmount.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C3_AmountMaskFollowsCultureDigitsUnlessOverridden()
        Using New SessionCulture(R_Common.eCulture.English, "en-US", Sub(c) c.NumberFormat.NumberDecimalDigits = 3)
            Using loForm As New InputJobForm()
                Dim loCulture = loForm.Place(New R_RadMaskedEditBox(), Sub(t) t.R_DecimalPlaces = 4)
                Dim loOwn = loForm.Place(New R_RadMaskedEditBox(), Sub(t)
                                                                       t.R_DecimalPlaces = 4
                                                                       t.R_OverrideDecimalPlaces = True
                                                                   End Sub)
                Dim loWhole = loForm.Place(New R_RadMaskedEditBox(), Sub(t) t.R_DecimalPlaces = 0)
                Assert.Equal("n3", loCulture.Mask)
                Assert.Equal("n4", loOwn.Mask)
                Assert.Equal("n0", loWhole.Mask)
                ' A "." culture keeps the box's own numeric provider.
                Assert.IsNotType(Of R_NumericMaskTextBoxProvider)(loCulture.MaskedEditBoxElement.Provider)

                loForm.Open()
                Enter(loWhole)
                Hosted(loWhole).SelectAll()
                TypeText(Hosted(loWhole), "98765")
                Leave(loForm.Other)
                Assert.Equal("9,876", loWhole.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C3_EmailMaskStopsTheSaveUntilValid()
        Using loForm As New InputMailForm()
            loForm.Store("K1") = New InputJobContact With {.CCODE = "K1", .CEMAIL = "old@example.com"}
            CType(loForm, R_IFormAccess)._SetAccess("A,U,D,P,V")
            loForm.Show()
            Application.DoEvents()
            loForm.conContact.R_GetEntity(New InputJobContact With {.CCODE = "K1"})
            loForm.btnEdit.PerformClick()

            Enter(loForm.txtMail)
            Hosted(loForm.txtMail).Text = "not-an-address"
            Leave(loForm.Other)
            Assert.False(loForm.txtMail.R_IsValid())

            Dim lcShown As String = Nothing
            Using loModal = Modal.Forms(Of R_ErrorForm)(Sub(f) lcShown = String.Join("|", f.Controls.OfType(Of RadGridView)().First().Rows.Select(Function(r) CType(r.DataBoundItem, R_Common.R_Error).ErrDescp)))
                loForm.btnSave.PerformClick()
                Assert.Single(loModal.Seen)
            End Using
            Assert.Equal("The value does not match the required format.", lcShown.Trim())
            Assert.Equal("old@example.com", loForm.Store("K1").CEMAIL)

            Enter(loForm.txtMail)
            Hosted(loForm.txtMail).Text = "new@example.com"
            Leave(loForm.Other)
            Assert.True(loForm.txtMail.R_IsValid())
            loForm.btnSave.PerformClick()
            Assert.Equal("new@example.com", loForm.Store("K1").CEMAIL)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conContact.R_Mode)
        End Using
    End Sub

    <Fact>
    Public Sub C4_DatePickerTakesTypedDatesAndStaysNullWhenEmpty()
        Using loForm As New InputJobForm()
            Dim loDate = loForm.Place(New R_RadDateTimePicker(), Sub(t) t.Name = "dtpDue")
            loForm.Open()
            Assert.Null(loDate.NullableValue)
            Assert.Equal("", loDate.Text)
            Assert.Equal("M/d/yyyy", loDate.NullText)
            Dim loBox = Hosted(loDate)

            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                Enter(loDate)
                TypeText(loBox, "13/45/2020")
                Leave(loForm.Other)
                Assert.Equal({"Invalid date"}, loModal.Texts.ToArray())
                Assert.False(loForm.Other.Focused)
                Assert.Null(loDate.NullableValue)

                ' A day the month lacks: refused whole, no value taken from a part typed so far,
                ' and the text stays as typed for the user to mend.
                loBox.Text = ""
                TypeText(loBox, "2/30/2024")
                Leave(loForm.Other)
                Assert.Equal({"Invalid date", "Invalid date"}, loModal.Texts.ToArray())
                Assert.Null(loDate.NullableValue)
                Assert.Equal("2/30/2024", loDate.Text)

                loBox.Text = ""
                TypeText(loBox, "7/4/2021")
                Leave(loForm.Other)
                Assert.Equal(2, loModal.Texts.Count)
                Assert.Equal(New Date?(New Date(2021, 7, 4)), loDate.NullableValue)
                Assert.Equal("7/4/2021", loDate.Text)

                ' Emptied, it is null again.
                Enter(loDate)
                loBox.Text = ""
                Leave(loForm.Other)
                Assert.Equal(2, loModal.Texts.Count)
                Assert.Null(loDate.NullableValue)
                Assert.Equal(DateTime.MinValue, loDate.Value)
            End Using
        End Using

        ' Built without the designer's initialisation, the picker keeps the text of the messages.
        Using loPlain As New R_RadDateTimePicker()
            Assert.Equal("No date selected", loPlain.NullText)
            Assert.Null(loPlain.NullableValue)
        End Using
    End Sub

    <Fact>
    Public Sub C4_PeriodPickerTakesYearAndMonth()
        Using loForm As New InputJobForm()
            Dim loPeriod = loForm.Place(New R_RadDateTimePicker(), Sub(t) t.R_IsPeriod = True)
            loForm.Open()
            Assert.Equal(DateTimePickerFormat.Custom, loPeriod.Format)
            Assert.Equal("yyyy-MM", loPeriod.CustomFormat)
            Assert.Equal("yyyy-MM", loPeriod.NullText)

            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                Enter(loPeriod)
                TypeText(Hosted(loPeriod), "2023-07")
                Leave(loForm.Other)
                Assert.Empty(loModal.Texts)
                Assert.Equal(New Date?(New Date(2023, 7, 1)), loPeriod.NullableValue)
                Assert.Equal("2023-07", loPeriod.Text)

                Enter(loPeriod)
                Hosted(loPeriod).Text = "July-2023"
                Leave(loForm.Other)
                Assert.Equal({"Invalid date"}, loModal.Texts.ToArray())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C4_TimePickerIsClearedByDelete()
        Using loForm As New InputJobForm()
            Dim loTime = loForm.Place(New R_RadTimePicker(), Sub(t) t.Name = "tpStart")
            loForm.Open()
            Assert.Equal("No time selected", loTime.NullText)
            Enter(loTime)
            TypeText(Hosted(loTime), "10:30 AM")
            Leave(loForm.Other)
            Assert.Equal(New TimeSpan(10, 30, 0), loTime.Value.Value.TimeOfDay)

            Enter(loTime)
            PressKey(Hosted(loTime), Keys.Delete)
            Assert.Null(loTime.Value)
            Assert.Equal("", loTime.Text)
        End Using
    End Sub

    <Fact>
    Public Sub C4_SpinEditorTakesTheCultureDecimalPlaces()
        Using New SessionCulture(R_Common.eCulture.English, "en-US", Sub(c) c.NumberFormat.NumberDecimalDigits = 3)
            Using loForm As New InputJobForm()
                Dim loCulture = loForm.Place(New R_RadSpinEditor(), Sub(t)
                                                                        t.Maximum = 100000D
                                                                        t.DecimalPlaces = 1
                                                                    End Sub)
                Dim loOwn = loForm.Place(New R_RadSpinEditor(), Sub(t)
                                                                    t.DecimalPlaces = 1
                                                                    t.R_OverrideDecimalPlaces = True
                                                                End Sub)
                Dim loWhole = loForm.Place(New R_RadSpinEditor(), Nothing)
                Assert.Equal(3, loCulture.DecimalPlaces)
                Assert.Equal(1, loOwn.DecimalPlaces)
                Assert.Equal(0, loWhole.DecimalPlaces)

                loForm.Open()
                Enter(loCulture)
                Hosted(loCulture).SelectAll()
                TypeText(Hosted(loCulture), "1234.5")
                Leave(loForm.Other)
                Assert.Equal(1234.5D, loCulture.Value)
                Assert.Equal("1,234.500", loCulture.Text)

                ' a number typed far too long and then typed again keeps the value typed last
                Enter(loCulture)
                Hosted(loCulture).SelectAll()
                TypeText(Hosted(loCulture), New String("9"c, 35))
                Hosted(loCulture).SelectAll()
                TypeText(Hosted(loCulture), "12.5")
                Leave(loForm.Other)
                Assert.Equal(12.5D, loCulture.Value)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub C5_CheckedDropDownJoinsTheCheckedValues()
        Using loForm As New InputJobForm()
            Dim loList = loForm.Place(New R_RadCheckedDropDownList(), Sub(t) t.Name = "cboTo")
            loList.Items.Add(New RadCheckedListDataItem("Alpha") With {.Value = "A"})
            loList.Items.Add(New RadCheckedListDataItem("Beta") With {.Value = "B"})
            loList.Items.Add(New RadCheckedListDataItem("Gamma") With {.Value = "C"})
            loForm.Open()
            Assert.Null(loList.R_GetValue(","))

            CType(loList.Items(2), RadCheckedListDataItem).Checked = True
            CType(loList.Items(0), RadCheckedListDataItem).Checked = True
            Assert.Equal("A;C", loList.R_GetValue(";"))
        End Using
    End Sub

    <Fact>
    Public Sub C5_RichTextEditorRoundTripsHtml()
        Using loForm As New InputJobForm()
            Dim loEditor = loForm.Place(New R_RadRichTextEditor(), Sub(t) t.Size = New Size(300, 100))
            loForm.Open()
            Dim lcHtml As String = "<p>Dear <b>customer</b>,</p><p>Total: 5 &lt; 7 &amp; done</p>"
            loEditor.R_SetDocument(Encoding.UTF8.GetBytes(lcHtml))
            Dim lcSaved As String = Encoding.UTF8.GetString(loEditor.R_GetByte())
            Assert.DoesNotContain("<html", lcSaved)

            ' What was saved reads back to the same document.
            loEditor.R_ClearDocument()
            Assert.Equal("", Encoding.UTF8.GetString(loEditor.R_GetByte()))
            loEditor.R_SetDocument(Encoding.UTF8.GetBytes(lcSaved))
            Assert.Equal(lcSaved, Encoding.UTF8.GetString(loEditor.R_GetByte()))
            Assert.Contains("Dear customer,", lcSaved)
            Assert.Contains("Total: 5 &lt; 7 &amp; done", lcSaved)
        End Using
    End Sub

End Class
