' Stand-in for Telerik UI for WinForms (not the real product): RadMessageBox as a plain modal
' dialog (a Form with the buttons), and its localization provider, written from their callers
' in src/.

Namespace Global.Telerik.WinControls

    ''' <summary>Ids of the message box texts.</summary>
    Public NotInheritable Class RadMessageStringID
        Friend Const OKButton As String = "OKButton"
        Friend Const CancelButton As String = "CancelButton"
        Public Const YesButton As String = "YesButton"
        Friend Const NoButton As String = "NoButton"
        Friend Const AbortButton As String = "AbortButton"
        Friend Const RetryButton As String = "RetryButton"
        Friend Const IgnoreButton As String = "IgnoreButton"
    End Class

    ''' <summary>Button texts of the message box; the default texts are English.</summary>
    Public Class RadMessageLocalizationProvider
        Inherits Telerik.WinControls.Localization.LocalizationProvider(Of RadMessageLocalizationProvider)

        Public Overrides Function GetLocalizedString(ByVal id As String) As String
            Select Case id
                Case RadMessageStringID.OKButton : Return "OK"
                Case RadMessageStringID.CancelButton : Return "Cancel"
                Case RadMessageStringID.YesButton : Return "Yes"
                Case RadMessageStringID.NoButton : Return "No"
                Case RadMessageStringID.AbortButton : Return "Abort"
                Case RadMessageStringID.RetryButton : Return "Retry"
                Case RadMessageStringID.IgnoreButton : Return "Ignore"
            End Select
            Return ""
        End Function
    End Class

    ''' <summary>The message box form: the text and one button per result.</summary>
    Public Class RadMessageBoxForm
        Inherits Form

        Private ReadOnly _oButtons As New FlowLayoutPanel()
        Private ReadOnly _oText As New Label()

        Friend Sub New(ByVal pcText As String, ByVal pcCaption As String, ByVal peButtons As MessageBoxButtons)
            Text = If(pcCaption, "")
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(360, 140)

            _oText.Text = If(pcText, "")
            _oText.Dock = DockStyle.Fill
            _oText.Padding = New Padding(12)
            _oButtons.Dock = DockStyle.Bottom
            _oButtons.FlowDirection = FlowDirection.RightToLeft
            _oButtons.Height = 40
            Controls.Add(_oText)
            Controls.Add(_oButtons)

            Dim laResults As DialogResult()
            Select Case peButtons
                Case MessageBoxButtons.OKCancel : laResults = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : laResults = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.YesNoCancel : laResults = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.RetryCancel : laResults = {DialogResult.Retry, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : laResults = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case Else : laResults = {DialogResult.OK}
            End Select

            ' RightToLeft flow: add the last button first so they read in order.
            For lnI As Integer = laResults.Length - 1 To 0 Step -1
                Dim loButton As New Button()
                loButton.Text = ButtonText(laResults(lnI))
                loButton.DialogResult = laResults(lnI)
                _oButtons.Controls.Add(loButton)
                If lnI = 0 Then AcceptButton = loButton
                If laResults(lnI) = DialogResult.Cancel OrElse laResults(lnI) = DialogResult.No OrElse laResults.Length = 1 Then CancelButton = loButton
            Next
        End Sub

        ''' <summary>The buttons, in the order shown.</summary>
        Public ReadOnly Property Buttons As List(Of Button)
            Get
                Return _oButtons.Controls.Cast(Of Button)().Reverse().ToList()
            End Get
        End Property

        Private Shared Function ButtonText(ByVal peResult As DialogResult) As String
            Dim lcId As String = RadMessageStringID.OKButton
            Select Case peResult
                Case DialogResult.Cancel : lcId = RadMessageStringID.CancelButton
                Case DialogResult.Yes : lcId = RadMessageStringID.YesButton
                Case DialogResult.No : lcId = RadMessageStringID.NoButton
                Case DialogResult.Abort : lcId = RadMessageStringID.AbortButton
                Case DialogResult.Retry : lcId = RadMessageStringID.RetryButton
                Case DialogResult.Ignore : lcId = RadMessageStringID.IgnoreButton
            End Select
            Return RadMessageLocalizationProvider.CurrentProvider.GetLocalizedString(lcId)
        End Function
    End Class

    ''' <summary>Shows a modal message box and returns the button the user chose.</summary>
    Public NotInheritable Class RadMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(ByVal pcText As String) As DialogResult
            Return Show(pcText, "", MessageBoxButtons.OK)
        End Function

        Public Shared Function Show(ByVal pcText As String, ByVal pcCaption As String, ByVal peButtons As MessageBoxButtons) As DialogResult
            Using loForm As New RadMessageBoxForm(pcText, pcCaption, peButtons)
                Return loForm.ShowDialog()
            End Using
        End Function
    End Class

End Namespace
