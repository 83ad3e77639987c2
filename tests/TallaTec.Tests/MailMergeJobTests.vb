Imports System.IO
Imports System.Text
Imports TallaTec
Imports Telerik.WinForms.Documents.Model

''' <summary>R5: R_MailMergeButton on a caller's form merges a template with the caller's records into .docx.</summary>
Public Class MailMergeJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    Public Class Customer
        Public Property Name As String
        Public Property City As String
    End Class

    ''' <summary>A caller's form with the button; it answers the button's events from its fields.</summary>
    Private Class MergeHost
        Inherits R_FormBase

        Public WithEvents Button As New R_MailMergeButton With {.Text = "Merge"}
        Public Template As Byte() = TemplateBytes()
        Public Data As Object = Customers()
        Public Cancel As Boolean
        Public ReadOnly Raised As New List(Of String)

        Public Sub New()
            ' A host program gives each of its forms the user's access.
            CType(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
            Controls.Add(Button)
        End Sub

        Private Sub Button_R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception) Handles Button.R_Prepare
            Raised.Add("Prepare")
            plCancel = Cancel
        End Sub

        Private Sub Button_R_GetByteParameter(ByRef poParameter() As Byte) Handles Button.R_GetByteParameter
            Raised.Add("GetByteParameter")
            poParameter = Template
        End Sub

        Private Sub Button_R_GetData(ByRef poData As Object) Handles Button.R_GetData
            Raised.Add("GetData")
            poData = Data
        End Sub

        Private Sub Button_R_After_Open_Form() Handles Button.R_After_Open_Form
            Raised.Add("After_Open_Form")
        End Sub

        Private Sub Button_R_OverwriteFileName(poData As Object, ByRef pcFileName As String) Handles Button.R_OverwriteFileName
            pcFileName = pcFileName & "_" & DirectCast(poData, Customer).Name
        End Sub
    End Class

    <Fact>
    Public Sub GenerateWritesOneDocxWithAPagePerRecord()
        Dim lcFile As String = Path.Combine(NewFolder(), "letters.docx")
        Using loHost As New MergeHost
            loHost.Button.R_MailMergeOutput = R_eMailMergeOutputOption.Generate
            loHost.Button.R_ExportFilePath = lcFile
            loHost.Show()
            Using loBoxes = Modal.MessageBoxes(DialogResult.OK)
                loHost.Button.PerformClick()
                Assert.Equal({"Mail merge completed."}, loBoxes.Texts)
            End Using
            Assert.Equal({"Prepare", "GetByteParameter", "GetData"}, loHost.Raised)
        End Using
        Assert.Equal({"Dear Ann of Oslo", "Dear Bob of Rome"}, Pages(lcFile))
    End Sub

    <Fact>
    Public Sub SplitFileWritesADocxPerRecordNamedByTheCaller()
        Dim lcDir As String = NewFolder()
        Using loHost As New MergeHost
            loHost.Button.R_MailMergeOutput = R_eMailMergeOutputOption.Generate
            loHost.Button.R_SplitFile = True
            loHost.Button.R_ExportFilePath = Path.Combine(lcDir, "letter.doc")
            loHost.Show()
            Using Modal.MessageBoxes(DialogResult.OK)
                loHost.Button.PerformClick()
            End Using
        End Using
        Assert.Equal({"letter_Ann.docx", "letter_Bob.docx"}, Directory.GetFiles(lcDir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray())
        Assert.Equal({"Dear Bob of Rome"}, Pages(Path.Combine(lcDir, "letter_Bob.docx")))
    End Sub

    <Fact>
    Public Sub ViewShowsThePreviewAndWritesOnlyOnOk()
        Dim lcFile As String = Path.Combine(NewFolder(), "view.docx")
        Using loHost As New MergeHost
            loHost.Button.R_ExportFilePath = lcFile
            ' The template comes from the template drop-down: the user picks the second one.
            Dim loTemplates As New R_MailMergeTemplateDropDownListUC
            loHost.Controls.Add(loTemplates)
            loTemplates.R_LoadMailMergeTemplate(New Dictionary(Of String, Byte()) From {
                {"Short", Xaml("<t:Paragraph><t:Span Text=""Hi ""/><t:MergeField PropertyPath=""Name""/></t:Paragraph>")},
                {"Letter", TemplateBytes()}})
            loHost.Button.R_MailMergeTemplate = loTemplates
            loHost.Show()
            loTemplates.Controls.OfType(Of R_RadDropDownList)().Single().SelectedIndex = 1

            Dim lcPreview As String = Nothing
            Dim lnAnswer As DialogResult = DialogResult.Cancel
            Dim loPreview As New Modal(Function(f)
                                           Dim loForm = TryCast(f, R_MailMergeForm)
                                           If loForm Is Nothing Then Return False
                                           lcPreview = String.Join(vbLf, Texts(loForm.rrtePreview.Document)) & "|" & loForm.rlblExportFilePath.Text
                                           If lnAnswer = DialogResult.OK Then loForm.btnOK.PerformClick() Else loForm.btnCancel.PerformClick()
                                           Return True
                                       End Function)
            Using loPreview
                loHost.Button.PerformClick()
                Assert.StartsWith("Dear Ann of Oslo" & vbLf & "Dear Bob of Rome|", lcPreview)
                Assert.EndsWith("|" & lcFile, lcPreview)
                Assert.False(File.Exists(lcFile))

                lnAnswer = DialogResult.OK
                Using Modal.MessageBoxes(DialogResult.OK)
                    loHost.Button.PerformClick()
                End Using
            End Using
            ' With a template control the bytes come from it, not from R_GetByteParameter.
            Assert.Equal({"Prepare", "GetData", "After_Open_Form", "Prepare", "GetData", "After_Open_Form"}, loHost.Raised)
        End Using
        Assert.Equal({"Dear Ann of Oslo", "Dear Bob of Rome"}, Pages(lcFile))
    End Sub

    <Fact>
    Public Sub OutputOptionControlChoosesPrint()
        Dim lcFile As String = Path.Combine(NewFolder(), "print.docx")
        Using loHost As New MergeHost
            Dim loOption As New R_MailMergeOutputOption
            loHost.Controls.Add(loOption)
            loHost.Button.R_MailMergeOutput = R_eMailMergeOutputOption.View
            loHost.Button.R_MailMergeOption = loOption
            loHost.Button.R_ExportFilePath = lcFile
            loHost.Show()
            loOption.rrrbPrint.PerformClick()
            Assert.Equal(R_eMailMergeOutputOption.Print, loOption.R_OutputOption)
            ' Print saves the file first (no preview, no message box). With no printer installed
            ' here, the failed print is reported on the form.
            Using loBoxes = Modal.MessageBoxes(DialogResult.OK), loViews = Modal.Forms(Of R_MailMergeForm)()
                Assert.Equal({"No printers are installed."}, Errors(Sub() loHost.Button.PerformClick()))
                Assert.Empty(loBoxes.Texts)
                Assert.Empty(loViews.Seen)
            End Using
        End Using
        Assert.Equal(2, Pages(lcFile).Count)
    End Sub

    <Fact>
    Public Sub MissingPathDataOrTemplateIsReportedOnTheForm()
        Using loHost As New MergeHost
            loHost.Button.R_NoDataMessage = "Nothing to merge"
            loHost.Show()
            ' No export path, in each output mode.
            For Each leOutput In {R_eMailMergeOutputOption.View, R_eMailMergeOutputOption.Generate, R_eMailMergeOutputOption.Print}
                loHost.Button.R_MailMergeOutput = leOutput
                Assert.Equal({"No export file path was given."}, Errors(Sub() loHost.Button.PerformClick()))
            Next

            loHost.Button.R_ExportFilePath = Path.Combine(NewFolder(), "none.docx")
            loHost.Data = New List(Of Customer)
            Assert.Equal({"Nothing to merge"}, Errors(Sub() loHost.Button.PerformClick()))
            loHost.Button.R_MailMergeOutput = R_eMailMergeOutputOption.View
            Assert.Equal({"Nothing to merge"}, Errors(Sub() loHost.Button.PerformClick()))
            loHost.Data = Nothing
            Assert.Equal({"There is no data to show."}, Errors(Sub() loHost.Button.PerformClick()))
            loHost.Template = Nothing
            Assert.Equal({"No mail merge template was given."}, Errors(Sub() loHost.Button.PerformClick()))

            ' A caller that cancels in R_Prepare stops the merge silently.
            loHost.Raised.Clear()
            loHost.Cancel = True
            Assert.Empty(Errors(Sub() loHost.Button.PerformClick()))
            Assert.Equal({"Prepare"}, loHost.Raised)
            Assert.False(File.Exists(loHost.Button.R_ExportFilePath))
        End Using
    End Sub

#Region "Helpers"

    Private Shared Function Customers() As List(Of Customer)
        Return New List(Of Customer) From {New Customer With {.Name = "Ann", .City = "Oslo"}, New Customer With {.Name = "Bob", .City = "Rome"}}
    End Function

    Private Shared Function Xaml(ByVal pcParagraphs As String) As Byte()
        Return Encoding.UTF8.GetBytes("<t:RadDocument xmlns:t=""clr-namespace:Telerik.WinForms.Documents.Model;assembly=Telerik.WinControls""><t:Section>" &
                                      pcParagraphs & "</t:Section></t:RadDocument>")
    End Function

    Private Shared Function TemplateBytes() As Byte()
        Return Xaml("<t:Paragraph><t:Span Text=""Dear ""/><t:MergeField PropertyPath=""Name""/><t:Span Text="" of ""/><t:MergeField PropertyPath=""City""/></t:Paragraph>")
    End Function

    Private Shared Function NewFolder() As String
        Dim lcDir As String = Path.Combine(Path.GetTempPath(), "tallatec-merge-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(lcDir)
        Return lcDir
    End Function

    ' The text of each page (section) of a .docx.
    Private Shared Function Pages(ByVal pcFile As String) As List(Of String)
        Dim loDocument As RadDocument
        Using loStream = File.OpenRead(pcFile)
            loDocument = New Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.DocxFormatProvider().Import(loStream)
        End Using
        Return Texts(loDocument)
    End Function

    Private Shared Function Texts(ByVal poDocument As RadDocument) As List(Of String)
        Return poDocument.Sections.Select(Function(s) String.Join(vbLf, s.Blocks.OfType(Of Paragraph)().Select(Function(p) String.Concat(p.Inlines.OfType(Of Span)().Select(Function(x) x.Text))))).ToList()
    End Function

    ' The error texts R_DisplayException showed while poAct ran.
    Private Shared Function Errors(ByVal poAct As Action) As List(Of String)
        Dim laErrors As New List(Of String)
        Using Modal.Errors(laErrors, Function(x) x.ErrDescp.Trim())
            poAct()
        End Using
        Return laErrors
    End Function

#End Region

End Class
