' Base Telerik form that tracks how it was opened, locks and unlocks the current record, and
' reports back to the form that opened it when it closes. An opener calls _InitFromMaster or
' _InitFromMasterItem to record the form model and the triggering button or menu item, then raises
' R_Init_From_Master. Closing, whether through FormClosing or R_Closing, goes through _Closing: it
' confirms if needed, raises R_FormClosing, unlocks records, and raises the matching
' R_Return_From_* event on the owner. For RunProg and PopUp forms without an Owner, it uses the
' form set by _SetRunProgOwner or _SetPopupOwner. Locking is handed to R_LockUnlock handlers.
' Errors are gathered in an R_Exception and shown modally in R_ErrorForm.
Option Compare Text

Imports System.ComponentModel
Imports R_Common
Imports System.IO
Imports Telerik.WinControls.UI
Imports System.Windows.Forms.Design
Imports TallaTec.Controls.Dock

''' <summary>
''' common base of all R_Form
''' </summary>
''' 
<System.ComponentModel.LicenseProviderAttribute(GetType(R_LicenseProvider))> _
Partial Public Class R_FormBase
    Inherits Telerik.WinControls.UI.RadForm
    Implements R_IFormBase, R_IFormAccess

    ' IFormBase event
    Public Event R_Init_From_Master(ByVal poParameter As Object)
    ''' <summary>
    ''' Each R_Return_From_* event is raised on the owner form while an owned form closes;
    ''' pcButtonName is the name of the button that opened the owned form.
    ''' </summary>
    Public Event R_Return_From_Detail(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    Public Event R_Return_From_View(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    Public Event R_Return_From_Print(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    Public Event R_Return_From_RunForm(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    Public Event R_Return_From_RunProg(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    Public Event R_Return_From_Inquiry(ByVal poOwnedForm As R_FormBase, ByVal pcButtonName As String)
    ''' <summary>
    ''' Handlers must set plSuccessLockUnlock to True to report success. After a Lock,
    ''' R_LockUnlockSubDetail treats a False value as a failed lock.
    ''' </summary>
    Public Event R_LockUnlock(ByVal peLockUnlock As R_eLockUnlock, ByVal poEntity As Object, ByRef plSuccessLockUnlock As Boolean)
    ''' <summary>
    ''' Passed ByRef and late-bound, so a handler can set e.Cancel; _Closing reads e.Cancel after
    ''' raising this event.
    ''' </summary>
    Public Event R_FormClosing(ByRef e As Object)
    Public Event R_ValidationOpenForm(ByRef plValid As Boolean, ByRef poError As R_Common.R_Exception)
    Public Event R_InitPredefine()
    Public Event R_Return_From_Predefined(ByVal poOwnedForm As R_FormBase)
    Private Event _ChildFormClosing(ByRef e As FormClosingEventArgs)
    ''' <summary>
    ''' Raised only through the Friend method R_Closed, with the DockWindowEventArgs and the owner
    ''' form supplied by the caller.
    ''' </summary>
    Public Event R_FormClosed(ByVal e As Telerik.WinControls.UI.Docking.DockWindowEventArgs, ByVal poOwnerForm As R_FormBase)
    Public Event R_ValidationOpenPopupForm(ByVal poParameter As Object, ByRef plValid As Boolean)

    ''' <summary>
    ''' Head conductor for the form's data, set through R_SetConductorHeader. _NotifyAllConductor
    ''' uses it without a Nothing check, so it must be set before that method is called.
    ''' </summary>
    Private _oConductorHeader As R_IConductor
    Private _oGridLookUp As R_RadGridView
    ''' <summary>
    ''' Chooses which branch of _Closing runs. It is set only by _InitFromMaster and
    ''' _InitFromMasterItem.
    ''' </summary>
    Private _Form_Model As R_eFormModel
    ''' <summary>
    ''' Untyped copy of the opening button, returned through R_IFormBase._getActionButton; _Button
    ''' holds the same object typed as RadButton.
    ''' </summary>
    Private _ActionButton As Object
    Private _Button As Telerik.WinControls.UI.RadButton
    ''' <summary>
    ''' When False, R_LockUnlockSubDetail runs the lock or unlock. When True, that method does
    ''' nothing.
    ''' </summary>
    Private _FindWithLock As Boolean

    ''' <summary>
    ''' Trimmed access string applied to the conductor tree by _SetAccess. A failed lock replaces
    ''' the conductors' access with "V" but leaves this field unchanged.
    ''' </summary>
    Private _cAccess As String
    Private _cAccessDetail As String

    Private _oComponents As Object

    ''' <summary>
    ''' Result values that _Closing reads from _PopupOwner and passes to the popup button's
    ''' _After_Open_Form.
    ''' </summary>
    Private _oPopUpEntityResult As Object
    ''' <summary>
    ''' Popup Result
    ''' </summary>
    ''' 
    Private _oPopUpResult As System.Windows.Forms.DialogResult

    <Browsable(False)> _
    Public ReadOnly Property R_Access() As String
        Get
            Return _cAccess
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property R_ConductorHeader() As R_IConductor
        Get
            Return Me._oConductorHeader
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property R_PopUpEntityResult() As Object
        Get
            Return _oPopUpEntityResult
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property R_PopUpResult() As System.Windows.Forms.DialogResult
        Get
            Return _oPopUpResult
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only after a successful Lock in R_LockUnlockSubDetail. An Unlock does not clear
    ''' it.
    ''' </summary>
    Friend _AlreadyLocked As Boolean
    Private loLicense As R_License
    <Browsable(False)> _
    Public ReadOnly Property R_DockParent() As Object
        Get
            Try

                ' Goes five levels up from the form. If any level is Nothing, the
                ' NullReferenceException is caught and Nothing is returned, so callers must check
                ' for Nothing before using .Parent as an R_DocumentWindow.
                Return Me.Parent.Parent.Parent.Parent.Parent
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Must be called before locking, access propagation or notifications can reach the form's
    ''' data.
    ''' </summary>
    Public Sub R_SetConductorHeader(ByVal poConductor As R_IConductor)
        Me._oConductorHeader = poConductor
    End Sub

    
    Public Sub R_DisplayException(ByVal poException As R_Common.R_Exception)
        ' Nothing is shown for an R_Exception without errors. The error list becomes the
        ' Detail-model parameter of R_ErrorForm, which has no button. If that form itself fails, a
        ' plain MsgBox is shown instead.
        If poException.Haserror Then
            Try
                Dim loError As R_FormBase = New R_ErrorForm
                CType(loError, R_IFormBase)._InitFromMaster(poException.GetErrorList, R_eFormModel.Detail, Nothing)
                loError.ShowDialog()
            Catch ex As Exception
                MsgBox("!!!Developer - ERROR!!! - R_FormBase.R_DisplayException - Cannot Display Exception")
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Same behaviour as R_LockUnlockSubDetail; it exists as a separate entry point for predefined
    ''' forms.
    ''' </summary>
    Public Sub R_LockUnlockSubPredefinedDetail(ByVal peLockUnlock As R_eLockUnlock)

        R_LockUnlockSubDetail(peLockUnlock)

    End Sub
    Public Sub R_LockUnlockSubDetail(ByVal peLockUnlock As R_eLockUnlock)
        Dim loEx As New R_Common.R_Exception
        Dim llSuccessLockUnlock As Boolean


        ' Works only when R_FindWithLock is False and the conductor has current data; otherwise
        ' nothing happens. For Lock with success True, it sets R_AlreadyLocked and restores the
        ' form's own access on the conductor tree. With success False, it sets "V" access and
        ' reports the message from error EFC040. For Unlock, the success flag is not inspected.
        Try
            'If Find With WithLock is false, then don't lock just display
            'data
            If R_FindWithLock = False Then
                'jika ada data baru lock

                If Me._oConductorHeader IsNot Nothing AndAlso _
                    Me._oConductorHeader.R_GetCurrentData IsNot Nothing Then

                    ' Reset before the event so a handler that never touches the flag counts as a
                    ' failed lock.
                    llSuccessLockUnlock = False
                    ' The event receives the value returned by R_CloneCurrentData, not the
                    ' conductor's R_GetCurrentData result.
                    R_LockUnlockSub(peLockUnlock, Me._oConductorHeader.R_CloneCurrentData(), llSuccessLockUnlock)

                    If peLockUnlock = R_eLockUnlock.Lock Then
                        If llSuccessLockUnlock = True Then
                            R_SetAlreadyLocked(True)
                            Me._oConductorHeader.R_SetMeAndChildAccess(Me.R_Access)
                        Else
                            R_SetAlreadyLocked(False)
                            Me._oConductorHeader.R_SetMeAndChildAccess("V")
                            ' Throwing routes to the catch below, which repeats the same fallback
                            ' state and queues the message for display.
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC040", "", "", "").ErrDescp)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Also catches exceptions from R_LockUnlock handlers. A failed Lock always leaves the
            ' conductors with "V" access and R_AlreadyLocked False. A failed Unlock is only
            ' reported.
            If peLockUnlock = R_eLockUnlock.Lock Then
                R_SetAlreadyLocked(False)
                Me._oConductorHeader.R_SetMeAndChildAccess("V")
            End If
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            Me.R_DisplayException(loEx)
        End If
    End Sub

    Public Sub R_LockUnlockSub(ByVal peLockUnlock As R_eLockUnlock, ByVal poEntity As Object, ByRef plSuccessLockUnlock As Boolean)

        ' A Nothing entity skips the event, so plSuccessLockUnlock keeps whatever value the caller
        ' passed in.
        If poEntity IsNot Nothing Then
            RaiseEvent R_LockUnlock(peLockUnlock, poEntity, plSuccessLockUnlock)
        End If

    End Sub

    Public Sub R_SetAlreadyLocked(ByVal plAlreadyLocked As Boolean)

        _AlreadyLocked = plAlreadyLocked

    End Sub


    Public Sub R_SetPopUpEntityResult(ByVal poPopUpEntityResult As Object)

        Me._oPopUpEntityResult = poPopUpEntityResult

    End Sub

    Public Sub R_SetPopUpResult(ByVal poPopUpResult As System.Windows.Forms.DialogResult)
        Me._oPopUpResult = poPopUpResult
    End Sub

    ''' <summary>
    ''' Public path into the same closing logic as FormClosing. e is late-bound and must expose a
    ''' writable Cancel member.
    ''' </summary>
    Public Sub R_Closing(ByRef e As Object)
        _Closing(e)
    End Sub

    Public Sub R_CloseDock()
        ' Expects the form four parent levels below a RadDock, and closes the dock window that is
        ' the form's direct parent. If a level below the fourth is missing, the Parent chain
        ' throws before the Nothing check.
        If Me.FindForm().Parent.Parent.Parent.Parent IsNot Nothing Then
            CType(Me.FindForm().Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock).CloseWindow(Me.FindForm.Parent)
        End If
    End Sub

    Public Sub R_CloseProgram()

        ' Nine levels up is the outer RadDock. The window six levels up, which holds the whole
        ' program rather than a single form, is the one closed.
        If Me.FindForm().Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent IsNot Nothing Then
            CType(Me.FindForm().Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock).CloseWindow(Me.FindForm.Parent.Parent.Parent.Parent.Parent.Parent)
        End If

    End Sub

    ''' <summary>
    ''' Trims before storing. Propagation to the conductors is skipped when no header conductor is
    ''' set yet.
    ''' </summary>
    Private Sub _SetAccess(ByVal pcAccess As String) Implements R_IFormAccess._SetAccess
        _cAccess = pcAccess.Trim()
        If _oConductorHeader IsNot Nothing Then
            _oConductorHeader.R_SetMeAndChildAccess(_cAccess)
        End If
    End Sub

    ''' <summary>
    ''' Forwards a status change from one conductor to the header conductor and its child group
    ''' boxes.
    ''' </summary>
    Private Sub _NotifyAllConductor(ByVal poSenderConductor As R_IConductor, ByVal pcStatus As String) Implements R_IFormBase._NotifyAllConductor
        _oConductorHeader.R_NotifyMeAndChildGroupBox(poSenderConductor, pcStatus)
    End Sub

    ''' <summary>
    ''' Runs on every close. If e.Cancel is still False after confirmation and R_FormClosing, it
    ''' takes one of two paths. With an Owner, it re-enables the Owner and does owner-side unlocks
    ''' and returns. Without an Owner, it unlocks its own record and reports to _RunProgOwner or
    ''' _PopupOwner. Any exception cancels the close and is displayed.
    ''' </summary>
    Private Sub _Closing(ByRef e As System.Object)
        Dim loEx As New R_Common.R_Exception
        Dim objForm As Object
        Dim loHostform As Telerik.WinControls.UI.Docking.RadDock
        Dim laoDocDetail As R_DocumentWindow
        Dim llRetval As DialogResult

        Try

            ' Confirmation appears only when CRUD is active, the close did not come from the menu,
            ' and R_ShowCloseConfirmation is True. The message is formatted with the document
            ' window's tooltip text, or an empty string when there is no dock parent.
            If Me._IsCRUDActive And Me._IsCloseFromMenu = False And Me._ShowCloseConfirmation = True Then

                llRetval = R_RadMessageBox.Show(String.Format(R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_CloseText", Nothing, "TallaTec_msgrsc"), If(Me.R_DockParent IsNot Nothing, CType(Me.R_DockParent.parent, R_DocumentWindow).ToolTipText, "")), _
                                                R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_CloseConfirmation", Nothing, "TallaTec_msgrsc"), MessageBoxButtons.OKCancel)

                ' Evaluates as (llRetval = Cancel) = True, so only Cancel stops the close; OK lets
                ' it proceed.
                If llRetval = Windows.Forms.DialogResult.Cancel = True Then
                    e.Cancel = True
                End If
            End If

            ' Raised even after the user cancelled, so a handler sees e.Cancel already True and
            ' may change it.
            RaiseEvent R_FormClosing(e)

            If e.Cancel = False Then
                If Me.Owner IsNot Nothing Then
                    ' The Owner is re-enabled whatever its type, before any R_FormBase-specific
                    ' handling.
                    Me.Owner.Enabled = True
                    If TypeOf (Me.Owner) Is R_FormBase Then
                        Dim loOwnerForm As R_FormBase
                        loOwnerForm = Me.Owner

                        ' A form opened from a menu item (R_RadMenuDetailItem, R_RadMenuPopupItem) has
                        ' _ButtonItem instead of _Button.
                        If _Button IsNot Nothing OrElse _ButtonItem IsNot Nothing Then

                            ' For Detail, both owner and child unlock first, so the owner's
                            ' handler of R_Return_From_Detail sees records already released.
                            If _Form_Model = R_eFormModel.Detail Then
                                loOwnerForm.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                                Me.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)

                                loOwnerForm._ReturnFromDetail(Me, _Button)

                                For Each laoDocDetail In CType(Me.Owner.Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock).DockWindows

                                    For Each objForm In laoDocDetail.Controls

                                        If TypeOf objForm Is R_FormBase AndAlso objForm IsNot Me.Owner Then
                                            CType(objForm, R_FormBase).Enabled = True
                                        End If

                                    Next
                                Next

                                ' Lets the owner know its Detail child has closed; nothing in this
                                ' class resets the flag.
                                loOwnerForm._SetIsCloseFromDetail(True)
                            ElseIf _Form_Model = R_eFormModel.View Then
                                loOwnerForm._ReturnFromView(Me, _Button)
                            ElseIf _Form_Model = R_eFormModel.Print Then
                                loOwnerForm._ReturnFromPrint(Me, _Button)
                            ElseIf _Form_Model = R_eFormModel.RunForm Then
                                loOwnerForm._ReturnFromRunForm(Me, _Button)
                            ElseIf _Form_Model = R_eFormModel.Inquiry Then
                                loOwnerForm._ReturnFromInquiry(Me, _Button)
                                ' Inquiry children are also dropped from the owner's R_OwnedForms,
                                ' which the R_InquiryOwner setter filled.
                                loOwnerForm._RemoveFromOwnedForm(Me)
                            End If

                            If Me.Owner.Parent IsNot Nothing Then
                                ' When the owner's hosting chain ends in a TemplateProgram, its
                                ' late-bound R_FormParent is set to the name of the owner's parent
                                ' control.
                                If TypeOf Me.Owner.Parent.Parent.Parent.Parent.Parent Is TemplateProgram Then
                                    CObj(Me.Owner.Parent.Parent.Parent.Parent.Parent).R_FormParent = Me.Owner.Parent.Name
                                End If
                            End If
                            ' Lookup-style children (LookUp, LookUpGrid, Find, PopUp) leave the
                            ' owner's state alone. Other models make the owner re-apply its own
                            ' access and, if its R_Conductor is in None or NormalMode, notify all
                            ' conductors with "normal".
                            If Not (Me._Form_Model = R_eFormModel.LookUp Or _
                                              Me._Form_Model = R_eFormModel.LookUpGrid Or _
                                              Me._Form_Model = R_eFormModel.Find Or _
                                              Me._Form_Model = R_eFormModel.PopUp) Then

                                loOwnerForm._SetAccess(CType(Me.Owner, R_FormBase).R_Access)

                                If TypeOf CType(Me.Owner, R_FormBase).R_ConductorHeader Is R_Conductor Then

                                    If (CType(CType(Me.Owner, R_FormBase).R_ConductorHeader, R_Conductor).R_Mode = R_Conductor.e_Mode.None Or _
                                        CType(CType(Me.Owner, R_FormBase).R_ConductorHeader, R_Conductor).R_Mode = R_Conductor.e_Mode.NormalMode) Then

                                        CType(CType(Me.Owner, R_FormBase).R_ConductorHeader, R_Conductor)._R_NotifyALL("normal")

                                    End If
                                End If
                            End If

                            ' A popup unlocks its own record. If its button is an R_PopUp with
                            ' R_WithLock, it also unlocks the owner. This cast requires _Button to
                            ' be an R_PopUp.
                            If _Form_Model = R_eFormModel.PopUp Then
                                Me.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                                If _Button IsNot Nothing Then
                                    If CType(Me._Button, R_PopUp).R_WithLock = True Then
                                        loOwnerForm.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                                    End If
                                End If
                            End If
                        End If
                        loOwnerForm = Nothing
                    End If
                ElseIf TypeOf (Me) Is R_FormBase Then

                    ' Without an Owner, the current record is unlocked. Unlock failures are
                    ' ignored so the close continues.
                    If _oConductorHeader IsNot Nothing AndAlso _
                                    Me._oConductorHeader.R_GetCurrentData IsNot Nothing Then
                        Dim llSuccessLockUnlock As Boolean
                        llSuccessLockUnlock = False
                        Try
                            R_LockUnlockSub(R_eLockUnlock.Unlock, Me._oConductorHeader.R_CloneCurrentData(), llSuccessLockUnlock)
                        Catch ex As Exception

                        End Try
                    End If

                    ' RunProg needs both the button and _RunProgOwner. The owner's return event
                    ' fires only if a dock window named with "DockWindowParent" plus a name is
                    ' still open. For MainForm and RunProg owners the name is the owner's own; for
                    ' Detail owners it is the name of that owner's Owner.
                    If _Form_Model = R_eFormModel.RunProg Then
                        If _Button IsNot Nothing And _RunProgOwner IsNot Nothing Then

                            If Me.FindForm().Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent IsNot Nothing Then
                                loHostform = TryCast(Me.FindForm().Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock)

                                'kalo ada
                                If loHostform IsNot Nothing Then
                                    Try
                                        laoDocDetail = Nothing
                                        'Cek Kalo ada data lagi 
                                        If (_RunProgOwner.R_FormModel = R_eFormModel.MainForm) Then
                                            laoDocDetail = _
                                            loHostform.DockWindows.Where(Function(x) x.Name.Contains("DockWindowParent" + Me._RunProgOwner.Name.Trim())).FirstOrDefault()
                                        ElseIf (_RunProgOwner.R_FormModel = R_eFormModel.Detail) Then
                                            If DirectCast(_RunProgOwner, Form).Owner IsNot Nothing Then
                                                laoDocDetail = _
                                                loHostform.DockWindows.Where(Function(x) x.Name.Contains("DockWindowParent" + DirectCast(_RunProgOwner, Form).Owner.Name.Trim())).FirstOrDefault()
                                            End If

                                        ElseIf (_RunProgOwner.R_FormModel = R_eFormModel.RunProg) Then
                                            If (_RunProgOwner IsNot Nothing) Then
                                                laoDocDetail = _
                                        loHostform.DockWindows.Where(Function(x) x.Name.Contains("DockWindowParent" + Me._RunProgOwner.Name.Trim())).FirstOrDefault()
                                            End If
                                        End If

                                        ' A missing window means the owning program is gone, so no
                                        ' return event is raised. Errors in this lookup are
                                        ' ignored.
                                        If laoDocDetail IsNot Nothing Then
                                            Me._RunProgOwner._ReturnFromRunProg(Me, Me._Button)
                                        End If
                                    Catch ex As Exception

                                    End Try

                                End If
                            End If

                        End If

                    ElseIf _Form_Model = R_eFormModel.PopUp Then
                        If _Button IsNot Nothing And _PopupOwner IsNot Nothing Then
                            If CType(Me._Button, R_PopUp).R_WithLock = True Then
                                Me._PopupOwner.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                            End If
                            CType(Me._Button, R_PopUp)._After_Open_Form(Me._PopupOwner.R_PopUpResult, Me._PopupOwner.R_PopUpEntityResult)

                        End If

                        Me._PopupOwner.Enabled = True

                    End If
                End If
            End If
        Catch ex As Exception
            ' Setting Cancel keeps the form open after any failure in the closing steps, and the
            ' error is shown.
            loEx.Add(ex)
            e.Cancel = True
        End Try
        If loEx.Haserror Then
            Me.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Form untuk menampung user menjalankan suatu program
    ''' Saat selesai me-run program, maka form akan ditutup
    ''' </summary>
    ''' 
    Private _RunProgOwner As R_FormBase
    ''' <summary>
    ''' Receiver of R_Return_From_RunProg when this RunProg form closes without an Owner.
    ''' </summary>
    Protected Friend Sub _SetRunProgOwner(ByVal poForm As R_FormBase)
        _RunProgOwner = poForm
    End Sub

    ''' <summary>
    ''' Form untuk dipakai pada saat forum berkomunikasi dengan Owner yang opennya secara popup 
    ''' Saat selesai popup Form ini ditutup dan sekaligus menentukan result Ok maupun Cancel untuk forum owner
    ''' </summary>
    ''' 
    Private _PopupOwner As R_FormBase
    ''' <summary>
    ''' Receiver of the unlock, result hand-off and re-enable when this PopUp form closes without an
    ''' Owner.
    ''' </summary>
    Protected Friend Sub _SetPopupOwner(ByVal poPopupOwner As R_FormBase)
        _PopupOwner = poPopupOwner
    End Sub


    ''' <summary>
    ''' Set True to skip the close confirmation in _Closing.
    ''' </summary>
    Private _IsCloseFromMenu As Boolean
    <Browsable(False)> _
    Public Property R_IsCloseFromMenu() As Boolean
        Get
            Return _IsCloseFromMenu
        End Get
        Set(ByVal value As Boolean)
            _IsCloseFromMenu = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property R_PopupOwner() As R_FormBase
        Get
            Return _PopupOwner
        End Get
    End Property


    ''' <summary>
    ''' Set on the owner by a closing Detail child.
    ''' </summary>
    Private _IsCloseFromDetail As Boolean
    <Browsable(False)> _
    Protected Friend ReadOnly Property R_IsCloseFromDetail() As Boolean
        Get
            Return _IsCloseFromDetail
        End Get
    End Property

    Protected Friend Sub _SetIsCloseFromDetail(ByVal plIsCloseFromDetail As Boolean)
        _IsCloseFromDetail = plIsCloseFromDetail
    End Sub

    ''' <summary>
    ''' The getter returns the last value set through this property, not MyBase.Size, so changes
    ''' made through the base class are not reflected.
    ''' </summary>
    Private _SizeForm As Size

    <Browsable(True)> _
    Public Shadows Property Size() As Size
        Get
            Return _SizeForm
        End Get
        Set(ByVal value As Size)
            _SizeForm = value
            MyBase.Size = value
        End Set
    End Property

    ''' <summary>
    ''' The field starts False; the DefaultValue attribute only guides the designer.
    ''' </summary>
    Private _ShowCloseConfirmation As Boolean
    <DefaultValue(True), Browsable(True), Category("Sollania Form")> _
    Public Property R_ShowCloseConfirmation() As Boolean
        Get
            Return _ShowCloseConfirmation
        End Get
        Set(ByVal value As Boolean)
            _ShowCloseConfirmation = value
        End Set
    End Property

    ''' <summary>
    ''' Friend so code in the same assembly can set it; outside callers read it through
    ''' R_FormParameter.
    ''' </summary>
    Friend _FormParameter As Object

    <Browsable(False)> _
    Public ReadOnly Property R_FormParameter() As Object
        Get
            Return _FormParameter
        End Get
    End Property

    Friend Sub R_Closed(ByVal e As Telerik.WinControls.UI.Docking.DockWindowEventArgs, ByVal poOwnerForm As R_FormBase)
        RaiseEvent R_FormClosed(e, poOwnerForm)

    End Sub


    Private _InquiryOwner As R_FormBase
    <Browsable(False)> _
    Friend Property R_InquiryOwner() As R_FormBase
        Get
            Return _InquiryOwner
        End Get
        Set(ByVal value As R_FormBase)
            ' Adds this form to the new owner's list but does not remove it from a previous owner.
            ' Setting the same owner twice adds it twice.
            _InquiryOwner = value
            If value IsNot Nothing Then
                value._OwnedForms.Add(Me)
            End If
        End Set
    End Property

    Private _OwnedForms As New List(Of R_FormBase)
    <Browsable(False)> _
    Public ReadOnly Property R_OwnedForms() As List(Of R_FormBase)
        Get
            Return Me._OwnedForms
        End Get

    End Property

    <Browsable(False)> _
    Public ReadOnly Property R_HasOwnedForm() As Boolean
        Get
            ' True while at least one Inquiry child is still registered.
            Return Me._OwnedForms.Count > 0
        End Get

    End Property

    Friend Sub _RemoveFromOwnedForm(ByVal poForm As R_FormBase)
        ' Removes only the first matching entry; a form not in the list is ignored.
        Me._OwnedForms.Remove(poForm)
    End Sub

    Private _ActionButtonItem As Object
    ''' <summary>
    ''' Set by _InitFromMasterItem for forms opened from a menu item. _Closing and _ReturnFromDetail
    ''' use it when _Button is Nothing.
    ''' </summary>
    Private _ButtonItem As Telerik.WinControls.UI.RadMenuButtonItem
    ''' <summary>
    ''' Only _ButtonItem is set here and _Button is left as it was; _Closing runs the owner return
    ''' and unlock steps for either.
    ''' </summary>
    Public Sub _InitFromMasterItem(ByVal poParameter As Object, ByVal peFormModel As R_eFormModel, ByVal poButton As R_RadMenuButtonItem, Optional ByVal poGridLookUp As R_RadGridView = Nothing)
        ' Unlike _InitFromMaster, no icon is loaded here.
        Dim loEx As New R_Common.R_Exception
        Try
            ' A Nothing grid leaves any previously stored grid in place.
            If Not poGridLookUp Is Nothing Then
                Me._oGridLookUp = poGridLookUp
            End If

            Me._Form_Model = peFormModel

            Me._ActionButtonItem = poButton

            If Not _ActionButtonItem Is Nothing Then
                Me._ButtonItem = DirectCast(_ActionButtonItem, Telerik.WinControls.UI.RadMenuButtonItem)
            End If
            ' Raised after the model and item are stored, so handlers can already read
            ' R_FormModel.
            RaiseEvent R_Init_From_Master(poParameter)

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            R_DisplayException(loEx)
        End If
    End Sub
    Public Sub _InitFromMaster(ByVal poParameter As Object, ByVal peFormModel As R_eFormModel, ByVal poButton As Telerik.WinControls.UI.RadButton, Optional ByVal poGridLookUp As R_RadGridView = Nothing) Implements R_IFormBase._InitFromMaster

        Dim loEx As New R_Common.R_Exception
        Dim lcIcon As String
        Dim lcPath As String
        Try
            If Not poGridLookUp Is Nothing Then
                Me._oGridLookUp = poGridLookUp
            End If

            ' Set before the event so handlers, and later _Closing, see the model.
            Me._Form_Model = peFormModel

            Me._ActionButton = poButton

            If Not _ActionButton Is Nothing Then
                Me._Button = DirectCast(_ActionButton, Telerik.WinControls.UI.RadButton)
            End If

            ' Handlers run before the icon is chosen.
            RaiseEvent R_Init_From_Master(poParameter)

            ' If the ImgIcon setting is missing or the file is absent, the embedded icon resource
            ' is used. For example, ImgIcon "app.ico" gives StartupPath\Image\app.ico.
            lcIcon = System.Configuration.ConfigurationManager.AppSettings("ImgIcon")

            lcPath = IO.Path.Combine(Application.StartupPath, "Image") & IO.Path.DirectorySeparatorChar & lcIcon
            If System.IO.File.Exists(lcPath) Then
                Me.Icon = New System.Drawing.Icon(lcPath)
            Else
                Me.Icon = My.Resources.Resources.icon
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            R_DisplayException(loEx)
        End If

    End Sub

    Private Sub _ReturnFromDetail(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromDetail
        ' Without a button (a form opened from a menu item), the name is that of the owned form's
        ' menu item.
        RaiseEvent R_Return_From_Detail(poOwnedForm, If(poButton IsNot Nothing, poButton.Name, poOwnedForm._ButtonItem.Name))
    End Sub

    Private Sub _ReturnFromView(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromView
        ' This and the other return methods below read poButton.Name, so they need a non-Nothing
        ' button.
        RaiseEvent R_Return_From_View(poOwnedForm, poButton.Name)
    End Sub

    Public Sub _ReturnFromPrint(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromPrint
        RaiseEvent R_Return_From_Print(poOwnedForm, poButton.Name)
    End Sub

    Public Sub _ReturnFromRunForm(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromRunForm
        RaiseEvent R_Return_From_RunForm(poOwnedForm, poButton.Name)
        ' After its handlers run, the owner form closes, which runs its own _Closing.
        Me.FindForm().Close()
    End Sub

    Public Sub _ReturnFromRunProg(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromRunProg
        RaiseEvent R_Return_From_RunProg(poOwnedForm, poButton.Name)
    End Sub

    Private Sub _ReturnFromInquiry(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton) Implements R_IFormBase._ReturnFromInquiry
        RaiseEvent R_Return_From_Inquiry(poOwnedForm, poButton.Name)
    End Sub

    Public Sub _ReturnFromPredefined(ByVal poOwnedForm As R_FormBase)

        RaiseEvent R_Return_From_Predefined(poOwnedForm)

    End Sub

    Public Sub _InitPredefine()
        RaiseEvent R_InitPredefine()
    End Sub

    Private _IsInitialized As Boolean


    ''' <summary>
    ''' Handler exceptions reach the caller; only the popup variant below catches and displays them.
    ''' </summary>
    Public Sub _ValidationOpenForm(ByRef plCancel As Boolean, ByRef poError As R_Common.R_Exception)
        RaiseEvent R_ValidationOpenForm(plCancel, poError)
    End Sub

    Friend Sub _ValidationOpenPopupForm(ByVal poParameter As Object, ByRef plCancel As Boolean)
        Dim loEx As R_Exception = New R_Exception
        Try
            ' Exceptions are shown, and plCancel keeps whatever value a handler set before
            ' failing.
            RaiseEvent R_ValidationOpenPopupForm(poParameter, plCancel)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' R_IFormBase accessors that expose the values stored by _InitFromMaster.
    ''' </summary>
    Private Function _getActionButton() As Object Implements R_IFormBase._getActionButton
        Return _ActionButton
    End Function

    Private Function _getFormModel() As R_eFormModel Implements R_IFormBase._getFormModel
        Return _Form_Model
    End Function

    Private Function _getGridLookUp() As R_RadGridView Implements R_IFormBase._getGridLookUp
        Return _oGridLookUp
    End Function

    Private _HeaderTitle As String
    <Browsable(False)> _
    <Description("Get and Set form main name for Predefined")> _
    Public Property R_HeaderTitle() As String
        Get
            Return _HeaderTitle
        End Get
        Set(ByVal value As String)
            _HeaderTitle = value
        End Set
    End Property

    Private _OwnerFormName As String
    Private _IsInquiryForm As Boolean

    ''' <summary>
    ''' Filled lazily by the help handler from the program id when empty, and reused on later
    ''' requests.
    ''' </summary>
    <Browsable(False)> _
    Public Property R_HelpFile() As String

    <Browsable(False)> _
    Public ReadOnly Property R_FormModel() As R_eFormModel

        Get
            Return _Form_Model
        End Get
    End Property

    <Browsable(False)> _
    Public Property R_Components() As Object
        Get
            Return _oComponents
        End Get
        Set(ByVal value As Object)
            _oComponents = value
        End Set
    End Property

    
    <Category("Sollania Locking")> _
    Public Property R_FindWithLock() As Boolean
        Get
            Return _FindWithLock
        End Get
        Set(ByVal value As Boolean)
            _FindWithLock = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property R_AlreadyLocked() As Boolean
        Get
            Return _AlreadyLocked
        End Get
    End Property

    ''' <summary>
    ''' Private implementation, so it can only be reached through the R_IFormAccess interface.
    ''' </summary>
    <Browsable(False)> _
    Private Property R_AccessDetail() As String Implements R_IFormAccess.R_AccessDetail
        Get
            Return _cAccessDetail
        End Get
        Set(ByVal value As String)
            _cAccessDetail = value
        End Set
    End Property

    ''' <summary>
    ''' Together with R_IsCloseFromMenu and R_ShowCloseConfirmation, decides whether _Closing asks
    ''' for confirmation.
    ''' </summary>
    Private _IsCRUDActive As Boolean

    <Browsable(False)> _
    Public Property R_IsCRUDActive() As Boolean
        Get
            Return Me._IsCRUDActive
        End Get
        Set(ByVal pbVal As Boolean)
            Me._IsCRUDActive = pbVal
        End Set
    End Property

    <Browsable(False)> _
    <DefaultValue(False)> _
    <Description("Set 'true' if this form is Inquiry Form")> _
    Public Property R_IsInquiryForm() As Boolean
        Get
            Return _IsInquiryForm
        End Get
        Set(ByVal value As Boolean)
            _IsInquiryForm = value
        End Set
    End Property

    <Browsable(False)> _
    <Description("Get and Set owner form name")> _
    Public Property R_OwnerFormName() As String
        Get
            Return _OwnerFormName
        End Get
        Set(ByVal value As String)
            _OwnerFormName = value
        End Set
    End Property

    ''' <summary>
    ''' Sends the WinForms event into _Closing; Cancel set there stops the close.
    ''' </summary>
    Private Sub R_FormBase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _Closing(e)
    End Sub

    Private Sub R_FormBase_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested

        Dim loEx As R_Exception
        Dim lcHelpFile As String
        Dim lsAssyName As String
        Dim lsHelpSubFolder As String
        Dim loForm As R_FormBase

        loEx = New R_Exception

        Try

            ' Without a configured help namespace, only the EFC049 message is shown.
            If String.IsNullOrWhiteSpace(Me._cHelpNamespace) Then
                R_RadMessageBox.Show(R_ExternalException.R_GetClassError("EFC049", "", "", "").ErrDescp, R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_Help", Nothing, "TallaTec_msgrsc"), MessageBoxButtons.OK)
            Else
                ' Appends "/" only when missing. For example, "docs" becomes "docs/" once, and
                ' later requests leave it unchanged because the last character is then "/".
                Me._cHelpNamespace &= If(CType(Me._cHelpNamespace.Last, String) = "/", "", "/")

                ' Forms whose type name is LoginForm or Menu use R_HelpFile directly, with no
                ' folder prefix.
                If Me.GetType().Name = "LoginForm" Or Me.GetType().Name = "Menu" Then
                    lcHelpFile = Me._cHelpNamespace & Me.R_HelpFile & ".htm"
                Else

                    If String.IsNullOrWhiteSpace(R_HelpFile) Then
                        ' Lookup-style forms take the program id from the owner's document window;
                        ' other forms take their own. The id is stored in R_HelpFile for later
                        ' requests.
                        If Me.R_FormModel = R_eFormModel.LookUp Or _
                           Me.R_FormModel = R_eFormModel.LookUpGrid Or _
                           Me.R_FormModel = R_eFormModel.Find Or _
                           Me.R_FormModel = R_eFormModel.PopUp Then
                            loForm = TryCast(Me.Owner, R_FormBase)
                            If loForm IsNot Nothing Then
                                Me.R_HelpFile = CType(loForm.R_DockParent.Parent, R_DocumentWindow).R_ProgramId
                            End If
                        Else
                            Me.R_HelpFile = CType(R_DockParent.Parent, R_DocumentWindow).R_ProgramId
                        End If
                    End If

                    ' R_HelpFile needs at least three characters. For example, "AB1234" gives
                    ' folder "AB", subfolder "1" and path namespace & "AB/1/AB1234.htm". A shorter
                    ' value throws, and the error is displayed.
                    lsAssyName = R_HelpFile.Substring(0, 2)
                    lsHelpSubFolder = R_HelpFile.Substring(2, 1)
                    lcHelpFile = Me._cHelpNamespace & String.Join("/", lsAssyName, lsHelpSubFolder, Me.R_HelpFile) & ".htm"
                End If


                System.Windows.Forms.Help.ShowHelp(Me, lcHelpFile, HelpNavigator.Topic)
            End If

        Catch ex As Exception
            loEx.Add(ex)

        End Try

        If loEx.Haserror Then
            Me.R_DisplayException(loEx)
        End If
    End Sub


    Private _cHelpNamespace As String

    
    Private Sub R_FormBase_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized

        ' Read only at run time, once the form is initialized; in the designer the field stays
        ' Nothing.
        If Not DesignMode Then
            _cHelpNamespace = System.Configuration.ConfigurationManager.AppSettings("R_HelpNamespace")
        End If
    End Sub

End Class
