' Displays a list of R_Error passed from the master form by binding it to bsErrorHeader.
Imports R_Common
Imports Telerik.WinControls.UI

Public Class R_ErrorForm
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub R_ErrorForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        ' Nothing or any other parameter type leaves the binding source unchanged.
        If poParameter IsNot Nothing AndAlso TypeOf poParameter Is List(Of R_Error) Then
            bsErrorHeader.DataSource = poParameter
        End If
    End Sub
End Class
