' A delete button that follows the data-entry status: NotifyStatus turns it off while a record is
' being initialised, added or edited, and otherwise turns it on only when there is data and
' access. A click hands the delete to the conductor. Its caption is the R_Text enum name unless
' R_OverrideText is set, and at run time the caption is localised once on Initialized.
Option Compare Text

Imports System.ComponentModel

Partial Public Class R_Delete

    ''' <summary>
    ''' Enum value whose name serves as both caption and resource id; it starts as Delete.
    ''' </summary>
    Private _eText As R_eText.R_TextDelete = R_eText.R_TextDelete.Delete

    ''' <summary>
    ''' Text enumeration for this button
    ''' </summary>
    <Browsable(True), Description("Text enumeration for this button"), Category("Sollania"), DefaultValue(0), Bindable(False)>
    Public Property R_Text() As R_eText.R_TextDelete
        Get
            Return _eText
        End Get
        Set(ByVal value As R_eText.R_TextDelete)
            _eText = value
            If R_OverrideText Then Exit Property
            MyBase.Text = value.ToString
        End Set
    End Property

    Public Overrides Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)
        ' LCase makes "Normal" and "normal" hit the same case; a status not listed here leaves
        ' Enabled as it was.
        Select Case LCase(status)
            Case "init"
                Me.Enabled = False
            Case "add"
                Me.Enabled = False
            Case "edit"
                Me.Enabled = False
            Case "normal"
                ' Example: HasData True but no access granted through R_SetHasAccess gives a
                ' disabled button.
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
            _Conductor._DELETE()
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub

    Private Sub R_Delete_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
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
