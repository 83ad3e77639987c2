Imports Telerik.WinControls

''' <summary>
''' Telerik's message box with the button texts of R_RadMessageBoxLocalization.
''' </summary>
Public Class R_RadMessageBox

    Public Shared Function Show(ByVal pcText As String) As DialogResult
        R_SetLocalization()
        Return RadMessageBox.Show(pcText)
    End Function

    Public Shared Function Show(ByVal pcText As String, ByVal pcCaption As String, ByVal peButtons As MessageBoxButtons) As DialogResult
        R_SetLocalization()
        Return RadMessageBox.Show(pcText, pcCaption, peButtons)
    End Function

    Private Shared Sub R_SetLocalization()
        If Not TypeOf RadMessageLocalizationProvider.CurrentProvider Is R_RadMessageBoxLocalization Then
            RadMessageLocalizationProvider.CurrentProvider = New R_RadMessageBoxLocalization
        End If
    End Sub

End Class
