' An edit button that is disabled during init, add and edit, and in the four other known statuses
' is enabled only when there is data and access; a click asks the conductor to start editing. At
' run time its caption is set on Initialized, fixed to Edit unless R_OverrideText keeps the
' designer text.
Option Compare Text

Partial Public Class R_Edit

    Public Overrides Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)
        Select Case LCase(status)
            Case "init"
                Me.Enabled = False
            Case "add"
                Me.Enabled = False
            Case "edit"
                Me.Enabled = False
            Case "normal"
                Me.Enabled = HasData AndAlso _HasAccess
            Case "save"
                Me.Enabled = HasData AndAlso _HasAccess
            Case "cancel"
                Me.Enabled = HasData AndAlso _HasAccess
            Case "remove"
                Me.Enabled = HasData AndAlso _HasAccess
        End Select
    End Sub

    Protected Overrides Sub R_CRUD_Click(ByVal sender As Object, ByVal e As EventArgs)
        If _Conductor IsNot Nothing Then
            _Conductor._EDIT()
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub

    Private Sub R_Edit_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        If Not Me.DesignMode _
        AndAlso Not String.IsNullOrEmpty(Me.Text) Then

            If Not R_OverrideText Then
                ' The ampersand marks E as the keyboard mnemonic, while the resource id leaves it
                ' out so the lookup key stays "Edit".
                MyBase.Text = "&Edit"
                Me._ResourceIdMenu = "Edit"
                R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
            Else
                R_RadControlExt.setTextLanguageBased(Me, Me)
            End If
        End If
    End Sub

End Class
