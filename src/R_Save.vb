' A save button whose enabling is the reverse of the delete and edit buttons: it is on only while
' a record is being added or edited, with no data or access check, and off in every other listed
' status. A click asks the conductor to save, and a missing conductor only shows a warning. The
' caption is the enum name unless R_OverrideText is set, and it is localised once at run time.
Option Compare Text

Imports System.ComponentModel

Partial Public Class R_Save

    Private _eText As R_eText.R_TextSave = R_eText.R_TextSave.Save

    ''' <summary>
    ''' Text enumeration for this button
    ''' </summary>
    <Bindable(False), Category("Sollania"), DefaultValue(0)> _
    <Browsable(True)> _
    <Description("Text enumeration for this button")> _
    Public Property R_Text() As R_eText.R_TextSave
        Get
            Return _eText
        End Get
        Set(ByVal value As R_eText.R_TextSave)
            _eText = value
            ' With R_OverrideText set, the enum is still stored but the designer-set caption is
            ' left unchanged.
            If R_OverrideText Then Exit Property
            MyBase.Text = value.ToString
        End Set
    End Property

    Public Overrides Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)
        Select Case LCase(status)
            Case "init"
                Me.Enabled = False
            Case "add"
                Me.Enabled = True
            Case "edit"
                Me.Enabled = True
            Case "normal"
                Me.Enabled = False
            Case "save"
                Me.Enabled = False
            Case "cancel"
                Me.Enabled = False
            Case "remove"
                Me.Enabled = False
        End Select
    End Sub

    Protected Overrides Sub R_CRUD_Click(ByVal sender As Object, ByVal e As EventArgs)
        If _Conductor IsNot Nothing Then
            _Conductor._SAVE()
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub

    Private Sub R_Save_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        ' Skipped in the designer and when Text is empty, so a button left blank gets no caption.
        If Not Me.DesignMode _
        AndAlso Not String.IsNullOrEmpty(Me.Text) Then

            If Not R_OverrideText Then
                MyBase.Text = _eText.ToString()
                Me._ResourceIdMenu = _eText.ToString()
                R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
            Else
                R_RadControlExt.setTextLanguageBased(Me, Me)
            End If
        End If
    End Sub

End Class
