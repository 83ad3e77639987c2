Option Compare Text

Partial Public Class R_Add

    ''' <summary>
    ''' Adding needs access only, not data. It is disabled in add and edit.
    ''' </summary>
    Public Overrides Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)
        Select Case LCase(status)
            Case "init"
                Me.Enabled = _HasAccess
            Case "add"
                Me.Enabled = False
            Case "edit"
                Me.Enabled = False
            Case "normal"
                Me.Enabled = _HasAccess
            Case "save"
                Me.Enabled = _HasAccess
            Case "cancel"
                Me.Enabled = _HasAccess
            Case "remove"
                Me.Enabled = _HasAccess
        End Select
    End Sub

    Protected Overrides Sub R_CRUD_Click(ByVal sender As Object, ByVal e As EventArgs)
        If _Conductor IsNot Nothing Then
            _Conductor._ADD()
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub

    Private Sub R_Add_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        If Not Me.DesignMode _
        AndAlso Not String.IsNullOrEmpty(Me.Text) Then

            If Not R_OverrideText Then
                MyBase.Text = "&Add"
                Me._ResourceIdMenu = "Add"
                R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
            Else
                R_RadControlExt.setTextLanguageBased(Me, Me)
            End If
        End If
    End Sub

End Class
