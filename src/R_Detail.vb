' A button that shows a detail form as a tab in the RadDock four parent levels above the button's
' own form. When clicked, it lets event handlers supply the target form and its parameters. It
' then reuses the tab whose name comes from that form's Name, or builds a new R_DocumentWindow,
' embeds the form, adds it to the dock and initialises it in detail mode. Unless access is
' view-only, the owner form's sub-detail is locked first. Afterwards the owner form and the forms
' in other tabs are disabled. The owner form's layout is suspended for the whole click and resumed
' on each exit path.
Option Compare Text
Imports System.ComponentModel
Imports R_Common
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
<System.ComponentModel.LicenseProviderAttribute(GetType(R_LicenseProvider)),
      System.Drawing.ToolboxBitmap(GetType(RadButton))>
Partial Public Class R_Detail
    Inherits R_RadButton


#Region "Property"
    ''' <summary>
    ''' Backs R_Run_As_Modal and starts as True, matching its DefaultValue, so the designer only
    ''' serializes the property when it is set to False.
    ''' </summary>
    Private _RunAsModal As Boolean = True
    Private _cTitle As String
    Private _EnableOnInquiry As Boolean = True

    <CategoryAttribute("Sollania Run As Modal ")>
    <DefaultValue(True)>
    Public Property R_Run_As_Modal As Boolean
        Get
            Return _RunAsModal
        End Get
        Set(ByVal value As Boolean)
            _RunAsModal = value
        End Set
    End Property

    <CategoryAttribute("Sollania Form Title")>
    <DescriptionAttribute("Set title form")>
    <Browsable(True)>
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(ByVal value As String)
            _cTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property, so the value read depends on whether the control is seen as
    ''' R_Detail or as R_RadButton.
    ''' </summary>
    <DefaultValue(True)>
    <Browsable(True)>
    Public Shadows Property R_EnableOnInquiry As Boolean
        Get
            Return _EnableOnInquiry
        End Get
        Set(ByVal value As Boolean)
            _EnableOnInquiry = value
            ' Forwarding the value to the base keeps both copies equal, so code that holds this
            ' control as R_RadButton reads the same setting.
            MyBase.R_EnableOnInquiry = value
        End Set
    End Property
#End Region

#Region "Event"

    ''' <summary>
    ''' Both arguments are ByRef, so a handler opens a detail only by assigning poTargetForm; if it
    ''' stays Nothing, the click just resumes layout and does nothing else.
    ''' </summary>
    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    ''' <summary>
    ''' Raised after R_Before_Open_Form, so a handler can replace the access string that the owner
    ''' form supplied before it is used for locking and passed to the target.
    ''' </summary>
    Public Event R_Access_Detail_Form(ByRef pcAccessDetail As String)

#End Region

#Region "Method"


    Private Sub R_Detail_Click(sender As Object, e As EventArgs) Handles Me.Click
        Dim lcAccessDetail As String
        Dim loFormTarget As R_FormBase = Nothing
        Dim lcTitle As String
        Dim loParams As Object = Nothing
        Dim loEx As New R_Exception
        Dim lcNameForm As String
        Try
            'di suspend karena akan lumayan berat prosesnya
            Me.FindForm.SuspendLayout()

            'ambil V,U,A,C,L,H
            lcAccessDetail = DirectCast(Me.FindForm, R_IFormAccess).R_AccessDetail

            RaiseEvent R_Before_Open_Form(loFormTarget, loParams)
            RaiseEvent R_Access_Detail_Form(lcAccessDetail)

            ' Option Compare Text makes this comparison ignore case, so "v" also counts as
            ' view-only and skips the lock.
            If (lcAccessDetail <> "V") AndAlso loFormTarget IsNot Nothing Then
                DirectCast(Me.FindForm, R_FormBase).R_LockUnlockSubDetail(R_eLockUnlock.Lock)
            End If
            If loFormTarget IsNot Nothing Then
                With loFormTarget
                    ' The owner's access string reaches the target only when the owner reports it
                    ' is already locked; otherwise the target keeps its own access.
                    If DirectCast(Me.FindForm, R_FormBase).R_AlreadyLocked = True Then DirectCast(loFormTarget, R_IFormAccess)._SetAccess(lcAccessDetail)
                    ' The Text becomes the tab caption, while the Name builds the window key, so
                    ' two forms with the same Name share one tab.
                    lcTitle = loFormTarget.Text.ToString().Trim()
                    lcNameForm = loFormTarget.Name.ToString().Trim()

                    ' Requires the owner form to sit exactly four Parent levels below a RadDock;
                    ' any other nesting raises an exception, which the outer Catch reports.
                    Dim loRad As RadDock = CType(Me.FindForm.Parent.Parent.Parent.Parent, RadDock)
                    Dim loDocumentWindowTarget As R_DocumentWindow
                    Dim loDocumentWindow As R_DocumentWindow
                    Try
                        ' For a form named FrmOrder the key is "DockWindowFrmOrderDetail"; a
                        ' missing key throws KeyNotFoundException, which routes into building a
                        ' new window.
                        loDocumentWindowTarget = loRad.DockWindows("DockWindow" & lcNameForm & "Detail")
                        ' When the tab already exists, the freshly supplied instance is disposed
                        ' unless it is already that tab's child, so the existing form stays in
                        ' use.
                        If loFormTarget.Parent IsNot loDocumentWindowTarget Then loFormTarget.Dispose()
                    Catch ex As Collections.Generic.KeyNotFoundException
                        loDocumentWindowTarget = New R_DocumentWindow
                        loDocumentWindowTarget.Name = "DockWindow" & lcNameForm & "Detail"
                        loDocumentWindowTarget.Text = lcTitle
                        loDocumentWindowTarget.R_Form = loFormTarget

                        ' Set before the window is added, so with three windows already docked the
                        ' new one gets index 3.
                        loDocumentWindowTarget.R_DocumentIndex = loRad.DockWindows.Count

                        loFormTarget.Owner = Me.FindForm

                        ' A form must be borderless and non-top-level before it can be added to
                        ' another control's Controls collection.
                        loFormTarget.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                        loFormTarget.TopLevel = False
                        loFormTarget.Dock = DockStyle.None

                        loDocumentWindowTarget.Controls.Add(loFormTarget)

                        ' A non-empty R_Title overrides the form's own Text as the tab caption.
                        If Not String.IsNullOrEmpty(_cTitle) Then
                            loDocumentWindowTarget.Text = _cTitle
                        End If

                        loDocumentWindowTarget.AutoScroll = True
                        loFormTarget.Show()


                        ' The form is shown and docked before _InitFromMaster runs, so
                        ' initialisation sees a visible, hosted form.
                        loRad.AddDocument(loDocumentWindowTarget)


                        DirectCast(loFormTarget, R_IFormBase)._InitFromMaster(loParams, R_eFormModel.Detail, Me, Nothing)

                        'agar saat di klik tidak kedip
                        loDocumentWindowTarget.TabStrip.TabIndex = 0


                    Finally

                        ' Runs for both the reused and the new window, so the target tab is
                        ' brought to the front either way.
                        If loDocumentWindowTarget IsNot Nothing Then loRad.ActiveWindow = loDocumentWindowTarget
                        For Each loDocumentWindow In loRad.DockWindows
                            If loDocumentWindow IsNot loDocumentWindowTarget Then
                                Dim loControl As Object
                                ' Only R_FormBase controls that sit directly in other windows are
                                ' disabled, and the form that owns this button is skipped.
                                For Each loControl In loDocumentWindow.Controls
                                    If TypeOf loControl Is R_FormBase Then
                                        If loControl IsNot Me.FindForm Then
                                            DirectCast(loControl, Form).Enabled = False 'untuk windows 10
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End Try

                    ' The owner form stays disabled after this handler returns, and nothing shown
                    ' here enables it again.
                    Me.FindForm.Enabled = False 'tambahan supaya form tidak di klik lagi
                    Me.FindForm.ResumeLayout(True)
                End With
            Else
                Me.FindForm.ResumeLayout(True)
            End If


        Catch ex As Exception
            ' Errors are collected rather than rethrown and shown through the owner form after the
            ' Try, so layout is resumed first whenever the form still exists.
            loEx.Add(ex)
            If Me.FindForm IsNot Nothing Then Me.FindForm.ResumeLayout(True)
        End Try
        If loEx.Haserror Then
            DirectCast(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If

    End Sub
#End Region

End Class
