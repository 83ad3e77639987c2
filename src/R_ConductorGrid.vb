' Ties one grid (a bound R_RadGridView or an unbound R_RadGridViewBase) to groups of registered
' controls and switches those groups on or off as the grid moves through init, add, edit, delete,
' save, cancel and normal states. Controls are registered through the Collect methods. R_NotifyAll
' works out whether the grid has rows, pushes the status to data controls, toggles each group and
' raises the matching event, then reports to the owning form. Conductors form a parent/child tree:
' an access string set on one conductor limits its grid and save buttons and then derives the
' children's access. EndInit must run after the grid and collections are filled, because it finds
' the owning form through them.
Option Compare Text

Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports System.Windows.Forms
Imports R_Common

''' <summary>
''' The provider named here is what LicenseManager.Validate consults in BeginInit.
''' </summary>
<Licenseprovider(GetType(R_LicenseProvider))>
Public Class R_ConductorGrid
    Inherits Component
    Implements R_IConductor
    Implements ISupportInitialize

    ''' <summary>
    ''' Owning form, found in EndInit when not already set. It shows errors, carries the
    ''' R_IsCRUDActive flag and receives status notifications.
    ''' </summary>
    Private WithEvents _oForm As R_FormBase = Nothing


#Region "MANY PROPERTY"

    ''' <summary>
    ''' Controls enabled only while adding; _NotifyALL turns them on for Add and off for Init,
    ''' Delete, Save, Cancel and Normal.
    ''' </summary>
    Private _oColEnableAdd As New Collection
    Private _oColEnableEdit As New Collection
    Private _oColEnableOther As New Collection
    ''' <summary>
    ''' Controls enabled only when the grid has rows and no add or edit is in progress.
    ''' </summary>
    Private _oColEnableHasData As New Collection
    ''' <summary>
    ''' Data controls are told every status through a late-bound NotifyStatus call; R_SaveBatch
    ''' members also get R_SetHasAccess from the access logic.
    ''' </summary>
    Private _oColDataControl As New Collection
    Private _oGrid As R_RadGridView = Nothing
    Private _oGridBase As R_RadGridViewBase = Nothing
    ''' <summary>
    ''' Comma-separated access letters such as "A,U,D,P,V". Letters are tested with String.Contains,
    ''' so order does not matter but case does; an empty value leaves grid access untouched.
    ''' </summary>
    Private _cAccess As String = ""
    Private loLicense As R_License = Nothing
    ''' <summary>
    ''' Copied from the row check in _NotifyALL just before the form is notified, so the form can
    ''' read it during that notification.
    ''' </summary>
    Friend glHasData As Boolean = False
#End Region

#Region "PARENT AND CHILD"
    ''' <summary>
    ''' Parent and header are exclusive: the parent setter refuses a header conductor, and the
    ''' header setter refuses true once a parent is set.
    ''' </summary>
    Private _oConductorParent As R_IConductor = Nothing
    Private _oListConductorChild As New List(Of R_IConductor)
#End Region

#Region "INTERFACE R_IConductor IMPLEMENTATIONS"

    Private _lIsHeader As Boolean = False

    <Category("Sollania Locking & Access"),
    Description("Please pick parent conductor for this conductor")>
    Public Property R_ConductorParent As R_IConductor Implements R_IConductor.R_ConductorParent
        Get
            Return _oConductorParent
        End Get
        Set(value As R_IConductor)
            ' Assigning Nothing leaves any existing parent in place.
            If value Is Nothing Then
                'do nothing
            ElseIf value Is Me Then
                MsgBox("Cannot set itself as parent conductor")
            ElseIf _lIsHeader = False Then
                ' The parent keeps this conductor in its child list, which is how access and
                ' group-box notifications reach it.
                _oConductorParent = value
                _oConductorParent.R_AddConductorChildCollection(Me)
            Else
                MsgBox("Cannot have parent conductor if conductor.R_IsHeader is true")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Private with Implements, so other conductors reach it only through R_IConductor.
    ''' </summary>
    Private Sub R_AddConductorChildCollection(poConductor As R_IConductor) Implements R_IConductor.R_AddConductorChildCollection
        _oListConductorChild.Add(poConductor)
    End Sub

    ''' <summary>
    ''' The stored access is applied at once to the grid and the save-batch buttons.
    ''' </summary>
    Private Sub R_SetMeAccess(pcAccess As String) Implements R_IConductor.R_SetMeAccess
        _cAccess = pcAccess
        R_SetButtonDataControlHasAccess()
    End Sub

    ''' <summary>
    ''' An explicit access is passed unchanged to every child. Without one, access is derived from
    ''' this conductor's own: any "U" gives children the full "A,U,D,P,V", anything else gives "V".
    ''' For example, a header holding "V,P" hands its children "V".
    ''' </summary>
    Private Sub R_SetChildAccess(Optional pcAccess As String = "") Implements R_IConductor.R_SetChildAccess
        Dim lcResult As String = ""
        If pcAccess <> "" Then
            For Each loConductor In _oListConductorChild
                lcResult = pcAccess
                loConductor.R_SetMeAndChildAccess(pcAccess)
            Next
        Else
            If _cAccess.Contains("U") Then 'kalo update Maka dia update, delete, add, preview
                lcResult = "A,U,D,P,V"
                If _oListConductorChild.Count > 0 Then
                    For Each loConductor In _oListConductorChild
                        loConductor.R_SetMeAndChildAccess("A,U,D,P,V")
                    Next
                End If
            Else
                lcResult = "V"
                If _oListConductorChild.Count > 0 Then
                    For Each loConductor In _oListConductorChild
                        loConductor.R_SetMeAndChildAccess("V")
                    Next
                End If
            End If
        End If

        ' Only a header writes the derived child access to the form's R_AccessDetail. With an
        ' explicit argument and no children, lcResult is never assigned, so "" is written.
        If _lIsHeader Then
            DirectCast(_oForm, R_IFormAccess).R_AccessDetail = lcResult
        End If
    End Sub


    ''' <summary>
    ''' Each conductor sets its own access first and then derives its children's. Access therefore
    ''' flows depth-first down the tree, with every level below the first derived from its parent.
    ''' </summary>
    Private Sub R_SetMeAndChildAccess(pcAccess As String) Implements R_IConductor.R_SetMeAndChildAccess
        R_SetMeAccess(pcAccess)
        R_SetChildAccess() 'tanpa ada isi parameter karena child
    End Sub

    ''' <summary>
    ''' When both grids are set, only the bound grid is used. For an Original grid each letter gates
    ''' one operation; A gates add, U gates edit and D gates delete. A permitted operation falls
    ''' back to the grid's own original setting, so access can narrow the grid but never widen it.
    ''' </summary>
    Private Sub R_SetButtonDataControlHasAccess() Implements R_IConductor.R_SetButtonDataControlHasAccess
        If _cAccess Is Nothing OrElse _cAccess = "" Then

        Else
            If _oGrid IsNot Nothing Then
                With _oGrid
                    'SET grid access
                    If _oGrid.R_GridType = R_eGridType.Original Then
                        If Not _cAccess.Contains("A") Then
                            ._lAccessAllowAddNewRow = False
                        Else
                            ._lAccessAllowAddNewRow = _oGrid._lOriginalAllowGridAdd
                        End If
                        If Not _cAccess.Contains("U") Then
                            ._lAccessAllowEditRow = False
                        Else
                            ._lAccessAllowEditRow = _oGrid._lOriginalAllowGridEdit
                        End If
                        If Not _cAccess.Contains("D") Then
                            ._lAccessAllowDeleteRow = False
                        Else
                            ._lAccessAllowDeleteRow = _oGrid._lOriginalAllowGridDelete
                        End If
                        If _cAccess.Trim = "V" Then
                            ._lAccessAllowAddNewRow = False
                            ._lAccessAllowEditRow = False
                            ._lAccessAllowDeleteRow = False
                        End If
                    ' A BatchUpdating grid looks only at "U": without it, add, edit and delete are
                    ' all off. With it, all three return to their original settings.
                    ElseIf .R_GridType = R_eGridType.BatchUpdating Then
                        'kalau gridnya tipe Batch Update, bisa cuma add, cuma edit, cuma delete
                        'hanya ada View dan Edit
                        If Not _cAccess.Contains("U") Then
                            ._lAccessAllowAddNewRow = False
                            ._lAccessAllowEditRow = False
                            ._lAccessAllowDeleteRow = False
                        Else
                            ._lAccessAllowAddNewRow = _oGrid._lOriginalAllowGridAdd
                            ._lAccessAllowEditRow = _oGrid._lOriginalAllowGridEdit
                            ._lAccessAllowDeleteRow = _oGrid._lOriginalAllowGridDelete
                        End If

                        'set DataControlButton access
                        If _cAccess.Contains("A") Or _cAccess.Contains("U") Or _cAccess.Contains("D") Then
                            For Each loControl In _oColDataControl
                                If TypeOf loControl Is R_SaveBatch Then
                                    loControl.R_SetHasAccess(True)
                                End If
                            Next
                        ElseIf _cAccess.Contains("V") Then
                            For Each loControl In _oColDataControl
                                If TypeOf loControl Is R_SaveBatch Then
                                    loControl.R_SetHasAccess(False)
                                End If
                            Next
                        End If
                    End If
                    ' The computed flags are copied to the grid's real Allow properties for both
                    ' grid types.
                    .AllowAddNewRow = ._lAccessAllowAddNewRow
                    .AllowEditRow = ._lAccessAllowEditRow
                    .AllowDeleteRow = ._lAccessAllowDeleteRow
                End With
            ElseIf _oGridBase IsNot Nothing Then
                ' Only R_RadGridUnbound grids are handled here, and only their _lAccess flags are
                ' set; the Allow properties are not copied as they are for the bound grid.
                If TypeOf _oGridBase Is R_RadGridUnbound Then
                    With _oGridBase
                        If Not _cAccess.Contains("U") Then
                            ._lAccessAllowAddNewRow = False
                            ._lAccessAllowEditRow = False
                            ._lAccessAllowDeleteRow = False
                        Else
                            ._lAccessAllowAddNewRow = _oGridBase._lOriginalAllowGridAdd
                            ._lAccessAllowEditRow = _oGridBase._lOriginalAllowGridEdit
                            ._lAccessAllowDeleteRow = _oGridBase._lOriginalAllowGridDelete
                        End If
                        'set DataControlButton access
                        If _cAccess.Contains("A") Or _cAccess.Contains("U") Or _cAccess.Contains("D") Then
                            For Each loControl In _oColDataControl
                                If TypeOf loControl Is R_SaveBatch Then
                                    loControl.R_SetHasAccess(True)
                                End If
                            Next
                        ElseIf _cAccess.Contains("V") Then
                            For Each loControl In _oColDataControl
                                If TypeOf loControl Is R_SaveBatch Then
                                    loControl.R_SetHasAccess(False)
                                End If
                            Next
                        End If

                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spreads a status to group boxes down the tree. The originating conductor skips its own box,
    ''' and each child receives Me as sender, so no notification is sent back to the conductor it
    ''' came from. The walk only goes to children, never to the parent.
    ''' </summary>
    Private Sub R_NotifyMeAndChildGroupBox(poSenderConductor As R_IConductor, pcStatus As String) Implements R_IConductor.R_NotifyMeAndChildGroupBox
        If poSenderConductor IsNot Me Then
            If _oR_RadGroupBox IsNot Nothing Then
                _oR_RadGroupBox.NotifyStatus(pcStatus)
            End If
        End If
        For Each loConductor In _oListConductorChild
            If loConductor IsNot poSenderConductor Then
                loConductor.R_NotifyMeAndChildGroupBox(Me, pcStatus)
            End If
        Next
    End Sub

    '======================================================

    <Category("Sollania Locking & Access"),
    Description("Is this conductor for header"),
    System.ComponentModel.DefaultValue(False)>
    Public Property R_IsHeader As Boolean Implements R_IConductor.R_IsHeader
        Get
            Return _lIsHeader
        End Get
        Set(value As Boolean)
            ' With a parent set, only false is accepted.
            If _oConductorParent Is Nothing Then
                _lIsHeader = value
            Else
                If value Then
                    MsgBox("Cannot set R_IsHeader to true if R_ParentConductor is not nothing")
                Else
                    _lIsHeader = value
                End If
            End If
        End Set
    End Property

#End Region

#Region "PREDEFINED VARIABLIE"

    <Browsable(False)>
    Public ReadOnly Property R_Grid As R_RadGridView
        Get
            Return _oGrid
        End Get
    End Property

#Region "RADCONTROL GROUP BOX"

    ''' <summary>
    ''' Group box or panel that this conductor disables while another conductor is adding or
    ''' editing.
    ''' </summary>
    Private _oR_RadGroupBox As R_IEnableGroup = Nothing
    <Category("Sollania RadGroupBox or RadPanel"),
     Description("RadGroupBox or RadPanel to disable when other conductor in add or edit mode")>
    Public Property R_RadGroupBox As R_IEnableGroup Implements R_IConductor.R_RadGroupBox
        Get
            Return _oR_RadGroupBox
        End Get
        Set(value As R_IEnableGroup)
            _oR_RadGroupBox = value
        End Set
    End Property

#End Region
#End Region

#Region "PREDEFINED METHODS"

    <Browsable(False)>
    Public Sub R_NotifyAll(peStatus As R_eGridStatus)
        ' Exceptions from the status change are collected and shown through the owning form
        ' instead of being thrown to the caller.
        Dim loEx As New R_Exception
        Try
            _NotifyALL(peStatus)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub
    <Browsable(False)>
    Public Sub CollectADD(ColObject As Object)
        ' The Collect methods only append, with no duplicate check; a control added twice is
        ' toggled twice per status.
        _oColEnableAdd.Add(ColObject)
    End Sub
    <Browsable(False)>
    Public Sub CollectEDIT(ColObject As Object)
        _oColEnableEdit.Add(ColObject)
    End Sub
    <Browsable(False)>
    Public Sub CollectHASDATA(ColObject As Object)
        _oColEnableHasData.Add(ColObject)
    End Sub
    <Browsable(False)>
    Public Sub CollectOTHER(ColObject As Object)
        _oColEnableOther.Add(ColObject)
    End Sub
    <Browsable(False)>
    Public Sub CollectDATACONTROL(ColObject As Object)
        _oColDataControl.Add(ColObject)
    End Sub
    <Browsable(False)>
    Public Sub CollectGRID(poObject As R_RadGridView)
        ' Replaces any grid set earlier; there is only one bound grid per conductor.
        _oGrid = poObject
    End Sub
    'grid unbound
    <Browsable(False)>
    Friend Sub CollectGridViewBase(poObject As R_RadGridViewBase)
        _oGridBase = poObject
    End Sub

    <Browsable(False)>
    Public Sub R_SaveBatchClickConductor()
        Dim loEx As New R_Exception
        Try
            _SaveBatchClickConductor()
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' The bound grid saves only when it is a batch-updating grid; the unbound grid is always asked
    ''' to save. When both are set, both save in that order.
    ''' </summary>
    Private Sub _SaveBatchClickConductor()
        If _oGrid IsNot Nothing Then
            If _oGrid.R_GridType = R_eGridType.BatchUpdating Then
                _oGrid.R_SaveBatchClick()
            End If
        End If

        If _oGridBase IsNot Nothing Then
            _oGridBase.R_SaveBatchClick()
        End If
    End Sub

    Private Sub _NotifyALL(peStatus As R_eGridStatus)
        Dim lHasData As Boolean = False
        Dim lcStatus As String = ""

        If _oGrid IsNot Nothing Then
            ' DataSource must be a BindingSource or Nothing. Any other type makes the cast throw,
            ' and R_NotifyAll then displays the error.
            If DirectCast(_oGrid.DataSource, BindingSource) IsNot Nothing AndAlso DirectCast(_oGrid.DataSource, BindingSource).Count > 0 Then
                lHasData = True
            End If
        ElseIf _oGridBase IsNot Nothing Then
            If _oGridBase.Rows.Count > 0 Then
                lHasData = True
            End If
        End If

        ' Data controls get the status before any collection is toggled, including on Init.
        _SetCol_DataControl(peStatus)

        ' Init, Delete, Save, Cancel and Normal disable the add and edit groups and enable the
        ' other group. For example, Save on an empty grid disables the has-data group and clears
        ' R_IsCRUDActive.
        Select Case peStatus
            Case R_eGridStatus.Init
                lcStatus = "init"
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_HasData(False)
            ' Add leaves the edit collection as it was, and Edit leaves the add collection as it
            ' was. Delete does not reset R_IsCRUDActive.
            Case R_eGridStatus.Add
                lcStatus = "add"
                _SetCol_Add(True)
                _SetCol_Other(False)
                _SetCol_HasData(False)
                If _oForm IsNot Nothing Then
                    _oForm.R_IsCRUDActive = True
                End If
            Case R_eGridStatus.Edit
                lcStatus = "edit"
                _SetCol_Edit(True)
                _SetCol_Other(False)
                _SetCol_HasData(False)
                If _oForm IsNot Nothing Then
                    _oForm.R_IsCRUDActive = True
                End If
            Case R_eGridStatus.Delete
                lcStatus = "remove"
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_HasData(lHasData)
            Case R_eGridStatus.Save
                lcStatus = "save"
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_HasData(lHasData)
                If _oForm IsNot Nothing Then
                    _oForm.R_IsCRUDActive = False
                End If
            Case R_eGridStatus.Cancel
                lcStatus = "cancel"
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_HasData(lHasData)
                If _oForm IsNot Nothing Then
                    _oForm.R_IsCRUDActive = False
                End If
            Case R_eGridStatus.Normal
                lcStatus = "normal"
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_HasData(lHasData)
                If _oForm IsNot Nothing Then
                    _oForm.R_IsCRUDActive = False
                End If
        End Select

        'aturan untuk notify
        If _oForm IsNot Nothing AndAlso peStatus <> R_eGridStatus.Init Then
            Me.glHasData = lHasData
            DirectCast(_oForm, R_IFormBase)._NotifyAllConductor(Me, lcStatus)
        End If
    End Sub


    ''' <summary>
    ''' Text boxes are switched through ReadOnly rather than Enabled, so true makes them editable
    ''' while they stay enabled. Members that match no listed type are set through a late-bound
    ''' Enabled property, so each must expose one.
    ''' </summary>
    Private Sub _SetCol(ByVal status As Boolean, loColl As Collection)
        For Each lo In loColl
            If TypeOf lo Is TextBox Or TypeOf lo Is MaskedTextBox Then
                lo.ReadOnly = Not status
            ElseIf TypeOf lo Is R_PredefinedDock Then
                DirectCast(lo, R_PredefinedDock).R_SetHasData(status)
            ElseIf TypeOf lo Is R_RadButton Then
                If DirectCast(lo, R_RadButton).R_IsAccess Then
                    If status Then
                        ' When enabling, an access button whose name equals cListAccessButton is
                        ' enabled and every other access button is disabled instead. The name test
                        ' ignores case under Option Compare Text. For example, with "btnApprove"
                        ' set, btnApprove turns on and btnReject turns off; when disabling, all of
                        ' them turn off.
                        If Not String.IsNullOrEmpty(cListAccessButton) And DirectCast(lo, R_RadButton).Name = cListAccessButton Then
                            DirectCast(lo, R_RadButton).Enabled = status
                        Else
                            DirectCast(lo, R_RadButton).Enabled = Not status
                        End If
                    Else
                        DirectCast(lo, R_RadButton).Enabled = status
                    End If
                Else
                    DirectCast(lo, R_RadButton).Enabled = status
                End If
            Else
                lo.Enabled = status
            End If
        Next
    End Sub
    <Browsable(False)>
    Public Sub _SetCol_Add(ByVal status As Boolean)
        _SetCol(status, _oColEnableAdd)
        ' The event fires after the collection is updated, so handlers see the controls already in
        ' their new state.
        RaiseEvent R_SetAdd(status)
    End Sub
    <Browsable(False)>
    Public Sub _SetCol_Edit(ByVal status As Boolean)
        _SetCol(status, _oColEnableEdit)
        RaiseEvent R_SetEdit(status)
    End Sub
    <Browsable(False)>
    Public Sub _SetCol_HasData(ByVal status As Boolean)
        _SetCol(status, _oColEnableHasData)
        RaiseEvent R_SetHasData(status)
    End Sub
    <Browsable(False)>
    Public Sub _SetCol_Other(ByVal status As Boolean)
        _SetCol(status, _oColEnableOther)
        RaiseEvent R_SetOther(status)
    End Sub
    <Browsable(False)>
    Private Sub _SetCol_DataControl(Status As R_eGridStatus)
        ' Each data control must expose a NotifyStatus method that takes the status value.
        For Each lo In _oColDataControl
            lo.NotifyStatus(Status)
        Next
    End Sub

    ''' <summary>
    ''' Only the bound grid is cloned through R_Utility.Clone; with just an unbound grid this
    ''' returns Nothing.
    ''' </summary>
    Private Function R_CloneCurrentData() As Object Implements R_IConductor.R_CloneCurrentData
        Dim loResult As Object = Nothing
        If _oGrid IsNot Nothing AndAlso _oGrid.CurrentRow IsNot Nothing Then
            loResult = R_Utility.Clone(_oGrid.CurrentRow.DataBoundItem)
        End If
        Return loResult
    End Function

    Private Function R_GetCurrentData() As Object Implements R_IConductor.R_GetCurrentData
        Dim loResult As Object = Nothing
        If _oGrid IsNot Nothing AndAlso _oGrid.CurrentRow IsNot Nothing Then
            loResult = _oGrid.CurrentRow.DataBoundItem
        End If
        ' When both grids have a current row, the unbound grid's item replaces the bound one.
        If _oGridBase IsNot Nothing AndAlso _oGridBase.CurrentRow IsNot Nothing Then
            loResult = _oGridBase.CurrentRow.DataBoundItem
        End If
        Return loResult
    End Function

#End Region

#Region "DELEGATE & EVENT"
    ''' <summary>
    ''' Raised by the _SetCol methods with the same flag given to the collection, so forms can
    ''' handle controls that were never registered.
    ''' </summary>
    Public Event R_SetAdd(ByVal plEnable As Boolean)
    Public Event R_SetEdit(ByVal plEnable As Boolean)
    Public Event R_SetHasData(ByVal plEnable As Boolean)
    Public Event R_SetOther(ByVal plEnable As Boolean)
#End Region

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        ' LicenseManager.Validate throws a LicenseException when no valid license is granted,
        ' which stops the component's initialization.
        loLicense = DirectCast(LicenseManager.Validate(GetType(R_ConductorGrid), Me), R_License)
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit

        Try
            ' The owning form is found from the grid, or else through the first Control in the
            ' first non-empty collection. A form that is not an R_FormBase makes the cast throw,
            ' and the error is shown in a message box.
            If _oForm Is Nothing Then
                If _oGrid IsNot Nothing Then
                    _oForm = DirectCast(_oGrid.FindForm(), R_FormBase)
                ElseIf _oGridBase IsNot Nothing Then
                    _oForm = DirectCast(_oGridBase.FindForm(), R_FormBase)
                End If
            End If
            ' Only the first non-empty collection is searched. For example, if the add collection
            ' holds only non-Control objects while the edit collection holds a TextBox, the form
            ' stays Nothing.
            If _oForm Is Nothing Then
                If _oColEnableAdd.Count > 0 Then
                    For Each lo In _oColEnableAdd
                        If TypeOf lo Is Control Then
                            _oForm = DirectCast(DirectCast(lo, Control).FindForm(), R_FormBase)
                            Exit For
                        End If
                    Next

                ElseIf _oColEnableEdit.Count > 0 Then
                    For Each lo In _oColEnableEdit
                        If TypeOf lo Is Control Then
                            _oForm = DirectCast(DirectCast(lo, Control).FindForm(), R_FormBase)
                            Exit For
                        End If
                    Next

                ElseIf _oColEnableHasData.Count > 0 Then
                    For Each lo In _oColEnableHasData
                        If TypeOf lo Is Control Then
                            _oForm = DirectCast(DirectCast(lo, Control).FindForm(), R_FormBase)
                            Exit For
                        End If
                    Next

                ElseIf _oColEnableOther.Count > 0 Then
                    For Each lo In _oColEnableOther
                        If TypeOf lo Is Control Then
                            _oForm = DirectCast(DirectCast(lo, Control).FindForm(), R_FormBase)
                            Exit For
                        End If
                    Next

                ElseIf _oColDataControl.Count > 0 Then
                    For Each lo In _oColDataControl
                        If TypeOf lo Is Control Then
                            _oForm = DirectCast(DirectCast(lo, Control).FindForm(), R_FormBase)
                            Exit For
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            MsgBox("R_ConductorGrid - End_Init - " & ex.Message)
        End Try

        Try
            ' A header conductor registers itself with the form. A second header shows a message
            ' and stops, and no header is registered while the form is Nothing.
            If _lIsHeader Then
                If _oForm IsNot Nothing Then
                    If _oForm.R_ConductorHeader Is Nothing Then
                        _oForm.R_SetConductorHeader(Me)
                    Else
                        MsgBox("DEVELOPER ERROR - 1 Form cannot have more than 1 conductor header")
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("R_ConductorGrid - End_Init - " & ex.Message)
        End Try



    End Sub

    ''' <summary>
    ''' Name of the single access button that _SetCol lets stay enabled when enabling a group.
    ''' </summary>
    Private cListAccessButton As String
    Public Sub R_SetAccessButton(pcAccess As String) Implements R_IConductor.R_SetAccessButton
        cListAccessButton = pcAccess
    End Sub


End Class
