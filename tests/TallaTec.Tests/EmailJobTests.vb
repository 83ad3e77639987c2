Imports System.IO
Imports System.Reflection
Imports TallaTec

''' <summary>R4: R_EmailForm collects the message, R_EmailEngineClient.R_SaveEmail sends it to the e-mail stand-in service.</summary>
Public Class EmailJobTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    <Fact>
    Public Sub FormResultIsSavedAsEml()
        Dim lcDir As String = NewFolder()
        Dim lcReport As String = Path.Combine(lcDir, "report.pdf")
        ' 500,000 bytes go up as three 200 KB chunks that the service joins again.
        Dim laReport(499999) As Byte
        For i As Integer = 0 To laReport.Length - 1
            laReport(i) = CByte(i Mod 251)
        Next
        File.WriteAllBytes(lcReport, laReport)
        Dim lcDropped As String = Path.Combine(lcDir, "dropped.txt")
        File.WriteAllText(lcDropped, "not sent")
        Dim lcLogo As String = Path.Combine(lcDir, "logo.png")
        File.WriteAllBytes(lcLogo, {137, 80, 78, 71, 1, 2, 3})

        Using loForm As New R_EmailForm
            loForm.Email.R_Reply_To = "sender@example.com"
            loForm.Email.R_To = "first.one@example.com, second@example.com"
            loForm.Email.R_Subject = "Monthly report"
            loForm.Show()
            Assert.Equal("sender@example.com", loForm.txtFrom.Text)
            Assert.Equal("Monthly report", loForm.txtSubject.Text)
            Assert.Equal(2, loForm.txtTo.CheckedItems.Count)

            ' The user picks two files, then removes the first one.
            PickFiles(loForm, lcDropped, lcReport)
            Assert.True(loForm.pnlAttachment.IsExpanded)
            DirectCast(Row(loForm, "btn_00"), R_RadButton).PerformClick()
            Assert.Null(Row(loForm, "txt_01"))
            Assert.Equal(lcReport, Row(loForm, "txt_00").Text)

            Editor(loForm).Text = "<p>Hello</p><img src=""" & lcLogo & """>"
            Type(loForm.txtCC, "boss@example.com")
            loForm.btnOk.PerformClick()

            Assert.False(loForm.Visible)
            Assert.Equal(DialogResult.OK, loForm.Email.R_DialogResult)
            Dim loPar = loForm.Email.R_EmailEngineResult
            Assert.Equal("first.one@example.com;second@example.com", loPar.Message.EMAIL_TO)
            Assert.Equal("<p>Hello</p><img src=""cid:img00"">", loPar.Message.EMAIL_BODY)
            Assert.Equal(lcLogo, loPar.Embeddeds.Single().FilePath)
            Assert.Equal("report", loPar.Attachments.Single().FileName)

            loPar.COMPANY_ID = "C001"
            loPar.USER_ID = "ADMIN"
            loPar.PROGRAM_ID = "TEST01"
            Dim lcId As String = Save(loPar)

            Dim lcEml As String = File.ReadAllText(Path.Combine(TestSession.OutFolder, lcId & ".eml"))
            Assert.Contains("From: sender@example.com", lcEml)
            Assert.Contains("To: first.one@example.com, second@example.com", lcEml)
            Assert.Contains("Cc: boss@example.com", lcEml)
            Assert.Contains("Subject: Monthly report", lcEml)
            Assert.Contains("Content-ID: <img00>", lcEml)
            Assert.Contains(Convert.ToBase64String(laReport, Base64FormattingOptions.InsertLineBreaks), lcEml)
            Assert.DoesNotContain("dropped", lcEml)
        End Using
    End Sub

    <Fact>
    Public Sub ValidationMarksEachBadFieldAndKeepsTheFormOpen()
        Using loForm As New R_EmailForm
            loForm.Email.R_Reply_To = ""
            loForm.Email.R_To = "ok@example.com;bad address"
            loForm.Show()
            Type(loForm.txtCC, "ann@example.com;b@example.com")
            loForm.btnOk.PerformClick()

            Assert.True(loForm.Visible)
            Assert.Equal(DialogResult.Cancel, loForm.Email.R_DialogResult)
            Assert.Equal("This Field cannot be empty", loForm.ErrEmpty.GetError(loForm.txtFrom))
            Assert.Equal("Email Address for this field is not valid", loForm.ErrEmpty.GetError(loForm.txtTo))
            Assert.Equal("Email Address for this field is not valid", loForm.ErrEmpty.GetError(loForm.txtCC))
            Assert.Equal("", loForm.ErrEmpty.GetError(loForm.txtBCC))
            Assert.Equal("This Field cannot be empty", loForm.ErrEmpty.GetError(loForm.txtSubject))

            ' Unticking every address leaves To empty.
            loForm.txtTo.CheckedItems.ForEach(Sub(x) x.Checked = False)
            Type(loForm.txtFrom, "me@")
            loForm.btnOk.PerformClick()
            Assert.Equal("This Field cannot be empty", loForm.ErrEmpty.GetError(loForm.txtTo))
            Assert.Equal("Email Address for this field is not valid", loForm.ErrEmpty.GetError(loForm.txtFrom))

            ' Corrected, the errors are cleared and only the ticked address is sent.
            DirectCast(loForm.txtTo.DropDownListElement.Items(0), Telerik.WinControls.UI.RadCheckedListDataItem).Checked = True
            Type(loForm.txtFrom, "me@example.com")
            Type(loForm.txtCC, "boss@example.com")
            Type(loForm.txtBCC, "audit@example.com")
            Type(loForm.txtSubject, "Hello")
            loForm.btnOk.PerformClick()
            Assert.False(loForm.Visible)
            Assert.Equal(DialogResult.OK, loForm.Email.R_DialogResult)
            Assert.True(New Control() {loForm.txtFrom, loForm.txtTo, loForm.txtCC, loForm.txtBCC, loForm.txtSubject}.All(Function(c) loForm.ErrEmpty.GetError(c) = ""))
            Dim loMessage = loForm.Email.R_EmailEngineResult.Message
            Assert.Equal("ok@example.com", loMessage.EMAIL_TO)
            Assert.Equal("audit@example.com", loMessage.EMAIL_BCC)
            Assert.Null(loForm.Email.R_EmailEngineResult.Attachments)
        End Using
    End Sub

    <Fact>
    Public Sub EnableFlagsAndTypedRecipients()
        Using loForm As New R_EmailForm
            loForm.Email.R_Reply_To = "fixed@example.com"
            loForm.Email.R_Enable_ReplyTo = False
            loForm.Email.R_Subject = "Fixed subject"
            loForm.Email.R_Enable_Subject = False
            loForm.Email.R_To = "ann@example.com"
            loForm.Email.R_Additional_To = True
            loForm.Show()
            Assert.False(loForm.txtFrom.Enabled)
            Assert.False(loForm.txtSubject.Enabled)
            Assert.True(loForm.txtTo.Enabled)
            Assert.Equal(Telerik.WinControls.RadDropDownStyle.DropDown, loForm.txtTo.DropDownListElement.DropDownStyle)

            loForm.txtTo.DropDownListElement.HostedControl.Text = "ann@example.com; not-an-address"
            loForm.btnOk.PerformClick()
            Assert.Equal("Email Address for this field is not valid", loForm.ErrEmpty.GetError(loForm.txtTo))

            loForm.txtTo.DropDownListElement.HostedControl.Text = "ann@example.com; extra@example.com;"
            loForm.btnOk.PerformClick()
            Assert.Equal(DialogResult.OK, loForm.Email.R_DialogResult)
            Assert.Equal("ann@example.com;extra@example.com", loForm.Email.R_EmailEngineResult.Message.EMAIL_TO)
            Assert.Equal("fixed@example.com", loForm.Email.R_EmailEngineResult.Message.EMAIL_FROM)
        End Using

        Using loForm As New R_EmailForm
            loForm.Email.R_To = "ann@example.com"
            loForm.Email.R_Enable_To = False
            loForm.Show()
            Assert.False(loForm.txtTo.Enabled)
            loForm.btnCancel.PerformClick()
            Assert.False(loForm.Visible)
            Assert.Equal(DialogResult.Cancel, loForm.Email.R_DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub SaveEmailErrorsBecomeRExceptions()
        Dim loPar As New R_Common.R_EmailEngineFrontPar
        loPar.Message.EMAIL_FROM = "me@example.com"
        loPar.Message.EMAIL_TO = "you@example.com"
        loPar.Attachments = New List(Of R_Common.R_EmailEngineFrontFile) From {New R_Common.R_EmailEngineFrontFile With {.FilePath = "", .FileId = "Att_00"}}
        Dim loEx = Assert.Throws(Of R_Common.R_Exception)(Function() Save(loPar))
        Assert.Equal("efc003", loEx.ErrorList.Single().ErrNo)

        ' A missing file.
        loPar.Attachments(0).FilePath = Path.Combine(NewFolder(), "missing.pdf")
        loEx = Assert.Throws(Of R_Common.R_Exception)(Function() Save(loPar))
        Assert.Single(loEx.ErrorList)

        ' The service refuses the message: its fault comes back as the error.
        loPar.Attachments = Nothing
        loPar.Message.EMAIL_TO = "not an address"
        loEx = Assert.Throws(Of R_Common.R_Exception)(Function() Save(loPar))
        Assert.Equal("EML05", loEx.ErrorList.Single().ErrNo)
    End Sub

#Region "Helpers"

    ' R_SaveEmail as a caller's OK handler makes it. Under Mono the WCF HTTP client posts its
    ' completion to the WinForms synchronization context, which the blocked UI thread never runs
    ' (the call hangs), so the call is made without one.
    Private Shared Function Save(ByVal poPar As R_Common.R_EmailEngineFrontPar) As String
        Dim loContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            Return New R_EmailEngineClient().R_SaveEmail(poPar)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(loContext)
        End Try
    End Function

    Private Shared Function NewFolder() As String
        Dim lcDir As String = Path.Combine(Path.GetTempPath(), "tallatec-mail-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(lcDir)
        Return lcDir
    End Function

    ' What the open-file dialog does when the user picks files and presses Open.
    Private Shared Sub PickFiles(ByVal poForm As R_EmailForm, ByVal ParamArray paFiles() As String)
        Dim loField As FieldInfo = GetType(FileDialog).GetField("fileNames", BindingFlags.Instance Or BindingFlags.NonPublic)
        loField.SetValue(poForm.OpenDialog, paFiles)
        GetType(FileDialog).GetMethod("OnFileOk", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(poForm.OpenDialog, {New ComponentModel.CancelEventArgs()})
    End Sub

    Private Shared Function Row(ByVal poForm As R_EmailForm, ByVal pcName As String) As Control
        Return poForm.pnlAttachment.PanelContainer.Controls(pcName)
    End Function

    Private Shared Function Editor(ByVal poForm As R_EmailForm) As LiveSwitch.TextControl.Editor
        Return poForm.pnlBody.Controls.OfType(Of LiveSwitch.TextControl.Editor)().Single()
    End Function

    ' Typing into an R_RadTextBox.
    Private Shared Sub Type(ByVal poBox As R_RadTextBox, ByVal pcText As String)
        poBox.TextBoxElement.TextBoxItem.HostedControl.Text = pcText
    End Sub

#End Region

End Class
