' Implements a Print button that opens the form supplied by R_Before_Open_Form as a tabbed
' document in the surrounding RadDock, reusing an existing tab that has the same header. Its
' enabled state follows status notices, data presence and access.
Option Compare Text

Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

<ToolboxBitmap(GetType(RadButton))>
Public Class R_Print
    Inherits R_UpdSavBase
    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)

    Protected Overrides Sub R_CRUD_Click(sender As Object, e As EventArgs)
        If _Conductor IsNot Nothing Then

            Dim poParent As R_FormBase = Nothing
            Dim loParameter As Object = Nothing
            Dim lcHeader As String
            RaiseEvent R_Before_Open_Form(poParent, loParameter)
            If poParent IsNot Nothing Then
                lcHeader = poParent.Text.ToString().Trim()
                Dim doc As R_DocumentWindow
                ' The RadDock is taken as the fourth Parent above the owning form, so the form
                ' must sit at exactly that depth.
                Dim ldRaddock As RadDock = Me.FindForm.Parent.Parent.Parent.Parent
                Try
                    ' Windows are named "DockWindow" plus the trimmed header, so a form titled "
                    ' Report " maps to "DockWindowReport"; if that window exists it is reused and
                    ' the newly supplied form is not shown.
                    doc = ldRaddock.DockWindows("DockWindow" + lcHeader.Trim())
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    doc = New R_DocumentWindow
                    doc.Name = "DockWindow" + lcHeader.Trim()
                    doc.Text = lcHeader
                    ' The host finds the form to close through R_Form, as for R_Detail and R_View.
                    doc.R_Form = poParent
                    doc.CloseAction = DockWindowCloseAction.Close
                    CType(poParent, Form).Owner = Me.FindForm
                    CType(poParent, RadFormControlBase).FormBorderStyle = Windows.Forms.FormBorderStyle.None
                    ' The form becomes a borderless, non-top-level child that fills the document,
                    ' so it can live inside the tab.
                    CType(poParent, Form).TopLevel = False
                    CType(poParent, Form).Dock = DockStyle.Fill
                    doc.Controls.Add(CType(poParent, Form))
                    CType(poParent, Form).Show()
                    ldRaddock.AddDocument(doc)
                    CType(poParent, R_IFormBase)._InitFromMaster(loParameter, TallaTec.R_eFormModel.Detail, Me, Nothing)

                    doc.TabStrip.TabIndex = 0
                Finally
                    ' Runs for both found and new windows and brings the document to the front;
                    ' afterwards the owning form is disabled.
                    If doc IsNot Nothing Then
                        ldRaddock.ActiveWindow = doc
                    End If
                End Try
                ldRaddock = Nothing
                Me.FindForm.Enabled = False
            End If
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub
    Public Overrides Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)
        ' Init, add and edit disable the button; normal, save, cancel and remove enable it only
        ' with data and access; any other status leaves it unchanged.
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

    Private Sub R_Print_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Me.Text = "&Print"
        _ResourceIdMenu = "Print"
        ' Outside the designer, the caption goes through the language-based menu text lookup after
        ' the resource id is set.
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
        End If
    End Sub
End Class
