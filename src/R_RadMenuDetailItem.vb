' A menu button item that, when clicked, opens a detail form in a document window of the parent
' form's RadDock. The click handler calls _DetailClick, which raises events so handlers can supply
' the target form, its parameter and the access code. It then locks the parent and passes the form
' to _CreateDocumentWindow, which reuses or creates the window. Errors from either step are
' collected into an R_Exception, rethrown, and shown by the parent form. Option Compare Text makes
' the access-code check case-insensitive.
Option Compare Text

Imports System.ComponentModel

Public Class R_RadMenuDetailItem
    Inherits R_RadMenuButtonItem

    Private _cTitle As String

    ''' <summary>
    ''' Defaults to True and is mirrored into the base item's property of the same name.
    ''' </summary>
    Private _EnableOnInquiry As Boolean = True

    Public Sub New()
        MyBase.New()
    End Sub

    <Category("Sollania Form Title")> _
    <Description("Set title form")> _
    <Browsable(True)> _
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(value As String)
            _cTitle = value
        End Set
    End Property

    <DefaultValue(True)> _
    <Browsable(True)> _
    Public Overloads Property R_EnableOnInquiry As Boolean
        Get
            Return _EnableOnInquiry
        End Get
        Set(value As Boolean)
            _EnableOnInquiry = value
            ' Overloads hides the base property, so the setter keeps the local field and the base
            ' value in step.
            MyBase.R_EnableOnInquiry = value
        End Set
    End Property

    ''' <summary>
    ''' Handlers receive the target form and parameter ByRef and must fill in the form. If it stays
    ''' Nothing, the click opens nothing and the parent stays enabled.
    ''' </summary>
    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    ''' <summary>
    ''' Handlers may rewrite the access code read from the parent form before it is applied.
    ''' </summary>
    Public Event R_Access_Detail_Form(ByRef pcAccessDetail As String)

    Private Sub R_RadMenuDetailItem_Click(sender As System.Object, e As System.EventArgs) Handles Me.Click
        Dim loEx As New R_Common.R_Exception

        Try
            Call Me._DetailClick()

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            Me.R_FormParent.R_DisplayException(loEx)
        End If

    End Sub

    Friend Sub _DetailClick()
        Dim loDetailForm As R_FormBase = Nothing
        Dim loParam As Object = Nothing
        Dim lctmpstr As String

        Dim loEx As New R_Common.R_Exception

        Try
            Call _ClosePopupDropDownButton()

            Me.R_FormParent.SuspendLayout()
            lctmpstr = DirectCast(Me.R_FormParent, R_IFormAccess).R_AccessDetail

            RaiseEvent R_Before_Open_Form(loDetailForm, loParam)
            RaiseEvent R_Access_Detail_Form(lctmpstr)

            ' Because of Option Compare Text, "v" also skips locking. Any other code locks the
            ' parent's sub-detail when a form was supplied.
            If lctmpstr <> "V" AndAlso loDetailForm IsNot Nothing Then
                Me.R_FormParent.R_LockUnlockSubDetail(R_eLockUnlock.Lock)
            End If


            If loDetailForm Is Nothing = False Then
                With CType(loDetailForm, R_IFormAccess)
                    ' The access code is pushed to the detail form only if the parent reports
                    ' being locked.
                    If Me.R_FormParent.R_AlreadyLocked Then ._SetAccess(lctmpstr)
                End With

                ' Expects the parent form to sit exactly four parents below the RadDock. Any other
                ' nesting makes DirectCast throw, and the error is collected.
                Dim loDockForm As Telerik.WinControls.UI.Docking.RadDock = DirectCast(Me.R_FormParent.Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock)

                Me._CreateDocumentWindow(loDetailForm, loDockForm, loParam)

                Me.R_FormParent.Enabled = False
            End If

        Catch ex As Exception
            loEx.Add(ex)
        Finally
            ' Runs even on error, so the layout suspended above is always resumed.
            Me.R_FormParent.ResumeLayout(True)
        End Try

        Call loEx.ThrowExceptionIfErrors()

    End Sub

    Friend Sub _CreateDocumentWindow(ByVal poTargetForm As R_FormBase, ByVal poDock As Object, ByVal poParameter As Object)
        Dim lcFormName As String
        Dim lcFormtext As String
        Dim loDocCurrent As R_DocumentWindow = Nothing

        lcFormName = poTargetForm.Name.ToString.Trim
        lcFormtext = poTargetForm.Text.ToString.Trim

        Dim loDockForm As Telerik.WinControls.UI.Docking.RadDock = DirectCast(poDock, Telerik.WinControls.UI.Docking.RadDock)

        Try
            ' The window key is built from the form name: Name "OrderForm" gives
            ' "DockWindowOrderFormDetail". A hit means the detail is already open, so the newly
            ' supplied form is disposed unless it is the one hosted there.
            loDocCurrent = DirectCast(loDockForm.DockWindows("DockWindow" & lcFormName & "Detail"), R_DocumentWindow)
            If poTargetForm.Parent IsNot loDocCurrent Then poTargetForm.Dispose()
        Catch ex As System.Collections.Generic.KeyNotFoundException
            loDocCurrent = New R_DocumentWindow()

            loDocCurrent.Name = "DockWindow" & lcFormName & "Detail"
            loDocCurrent.Text = lcFormtext
            loDocCurrent.R_Form = poTargetForm
            ' The index equals the window count before adding; for example, two existing windows
            ' give index 2.
            loDocCurrent.R_DocumentIndex = loDockForm.DockWindows.Count


            loDocCurrent.AutoScroll = True

            poTargetForm.Owner = Me.R_FormParent

            poTargetForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            ' A Form must be non-top-level before it can be added as a child control.
            poTargetForm.TopLevel = False
            poTargetForm.Dock = DockStyle.Fill

            loDocCurrent.Controls.Add(poTargetForm)

            If Not String.IsNullOrWhiteSpace(_cTitle) Then loDocCurrent.Text = _cTitle

            poTargetForm.Show()
            loDockForm.AddDocument(loDocCurrent)
            ' Initialised only after the window is docked, with this item as the opener and the
            ' Detail model.
            poTargetForm._InitFromMasterItem(poParameter, R_eFormModel.Detail, Me, Nothing)

            loDocCurrent.TabStrip.TabIndex = 0

        Finally
            If loDocCurrent Is Nothing = False Then
                loDockForm.ActiveWindow = loDocCurrent
            End If

            ' Every dock window must be an R_DocumentWindow or this loop throws
            ' InvalidCastException. Every form except the active window's is disabled.
            For Each loItem As R_DocumentWindow In loDockForm.DockWindows
                If loItem IsNot loDocCurrent Then
                    loItem.R_Form.Enabled = False
                End If
            Next
        End Try

        loDockForm = Nothing
    End Sub

End Class
