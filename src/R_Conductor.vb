' Drives one data-entry area of a form through find, add, edit, cancel, delete and save, holding
' the current record in a BindingSource and raising events (R_ServiceGetRecord, R_ServiceSave,
' R_ServiceDelete, R_Display and the Before/After/Check events) so the form does the data work.
' After each step _R_NotifyALL sets the mode, notifies the registered data controls and switches
' the enable collections that the Collect* methods filled during designer initialization. Record
' locks go through the owning R_FormBase's R_LockUnlockSub; a detail conductor locks the header
' conductor's record, not its own. Conductors form a parent/child tree, so access strings and
' group-box status flow downward. EndInit must run before any operation, because it finds the form
' that every error path reports to.
Option Compare Text

Imports LanreNixResources
Imports R_Common
Imports R_Deployment
Imports System.ComponentModel
Imports System.Reflection
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.Styles
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.UI.Localization

''' <summary>
''' BeginInit passes this class to LicenseManager.Validate, which asks the R_LicenseProvider named
''' here; a refused license throws during the designer-generated initialization.
''' </summary>
<LicenseProvider(GetType(R_LicenseProvider))> _
Public Class R_Conductor
    Inherits Component
    Implements ISupportInitialize, R_IConductor

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so _Form_Load can handle the form's Load. Nothing here sets it except
    ''' EndInit, which takes the form of the first registered control; every error path calls
    ''' R_DisplayException on it, so it must be found before any operation runs.
    ''' </summary>
    Private WithEvents _oForm As R_FormBase = Nothing

    ''' <summary>
    ''' Enable collections filled by CollectADD, CollectEDIT, CollectOTHER and CollectHASDATA.
    ''' _R_NotifyALL turns the add set on only in add mode and the edit set on only in edit mode.
    ''' The "other" set is on in normal mode and off during add or edit, and the has-data set
    ''' follows whether the binding source holds a record.
    ''' </summary>
    Private _oColEnableAdd As New Collection
    Private _oColEnableEdit As New Collection
    Private _oColEnableOther As New Collection
    Private _oColEnableHasData As New Collection

    ''' <summary>
    ''' Data controls from CollectUPDSAV. Each one gets NotifyStatus on every status change, its
    ''' access flag from R_SetButtonDataControlHasAccess, and R_Check* validation in normal mode.
    ''' </summary>
    Private _oColDataControl As New Collection
    ''' <summary>
    ''' Grids from CollectGRID; only those whose R_GridType is Navigator are kept in step with the
    ''' current record.
    ''' </summary>
    Private _oColGrid As New Collection
    ''' <summary>
    ''' Error providers; _SAVE stops at the first one that reports errors, and _CANCEL clears them
    ''' all.
    ''' </summary>
    Private _oColErrProvider As New Collection

    ''' <summary>
    ''' Comma-separated access letters; R_SetButtonDataControlHasAccess tests for A, U, D, P and V
    ''' with Contains, and an empty value leaves the buttons untouched.
    ''' </summary>
    Private _cAccess As String = ""

    ''' <summary>
    ''' Stays None until the first _R_NotifyALL; _Form_Load uses None to decide whether R_INIT still
    ''' has to run.
    ''' </summary>
    Private _eMode As e_Mode = e_Mode.None

    ''' <summary>
    ''' Last status given to _R_NotifyALL; _ADD, _EDIT, _DELETE and _SAVE read it first so a failure
    ''' can send the same status again.
    ''' </summary>
    Private _sProcessStatus As String

    ''' <summary>
    ''' Snapshot of the current record, made by _ADD, _EDIT and _DELETE before they change anything.
    ''' _CANCEL and the rollback paths rebind it, so cancel restores whatever the last of those
    ''' three captured.
    ''' </summary>
    Private _oOldEntity As Object

    Private _oBindingSource As BindingSource
    Private loLicense As R_License = Nothing

    ''' <summary>
    ''' By default delete asks for confirmation, while cancel does not, because the cancel flag
    ''' starts as True.
    ''' </summary>
    Private _lDisableDeleteConfirmation As Boolean = False
    Private _lDisableCancelConfirmation As Boolean = True

    ''' <summary>
    ''' Name of the one R_RadButton marked R_IsAccess that _SetCol enables when its collection is
    ''' switched on; see _SetCol.
    ''' </summary>
    Private cListAccessButton As String

    Private _lAutoIncrement As Boolean
    ''' <summary>
    ''' Filled by _SetAddGUID during _ADD and handed to the save service through R_Context in _SAVE.
    ''' </summary>
    Private _cAutoIncrementKeyGUID As String

    Private _DisableDataNotFound As Boolean

#Region "Component Designer"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's own parameterless constructor, so InitializeComponent
        ' runs before the component joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

#End Region

#Region "Conductor Relationship with Group Box"

    ''' <summary>
    ''' The setter ignores Nothing, so a parent can be set but never cleared here. It also refuses
    ''' itself, and refuses any parent while this conductor is a header. On success it registers
    ''' itself in the parent's child list, which R_SetChildAccess and R_NotifyMeAndChildGroupBox
    ''' walk.
    ''' </summary>
    <Description("Please pick parent conductor for this conductor")> _
    <Category("Sollania Locking & Access")> _
    Public Property R_ConductorParent As R_IConductor Implements R_IConductor.R_ConductorParent
        Get
            Return _oConductorParent
        End Get
        Set(value As R_IConductor)
            If value Is Nothing Then
                Return
            End If

            If value Is Me Then
                MsgBox("Cannot set itself as parent conductor", MsgBoxStyle.OkOnly)
                Return
            End If

            If _lIsHeader = False Then
                _oConductorParent = value
                _oConductorParent.R_AddConductorChildCollection(Me)
            Else
                MsgBox("Cannot have parent conductor if conductor.R_IsHeader is true", MsgBoxStyle.OkOnly)
            End If
        End Set
    End Property
    Private _oConductorParent As R_IConductor = Nothing

    ''' <summary>
    ''' Implemented privately, so other conductors reach it only through R_IConductor, which is how
    ''' the parent setter above calls it.
    ''' </summary>
    Private Sub R_AddConductorChildCollection(poConductor As R_IConductor) Implements R_IConductor.R_AddConductorChildCollection
        _oListConductorChild.Add(poConductor)
    End Sub

    Private _oListConductorChild As New List(Of R_IConductor)

    ''' <summary>
    ''' Stores the access string, then recomputes which data controls may be enabled from it.
    ''' </summary>
    Private Sub R_SetMeAccess(pcAccess As String) Implements R_IConductor.R_SetMeAccess
        _cAccess = pcAccess
        R_SetButtonDataControlHasAccess()

    End Sub
    ''' <summary>
    ''' With an explicit pcAccess, each child receives it exactly. With none, children get
    ''' "A,U,D,P,V" if this conductor's access contains "U", otherwise "V". For example, a header
    ''' holding "V,P" gives its children "V", and one holding "A,U,V" gives them full access. Each
    ''' child repeats the rule for its own children.
    ''' </summary>
    Private Sub R_SetChildAccess(Optional pcAccess As String = "") Implements R_IConductor.R_SetChildAccess
        Dim lcAccess As String = ""
        Dim loConductor As R_IConductor

        If pcAccess <> "" Then
            lcAccess = pcAccess
            For Each loConductor In _oListConductorChild
                ' R_SetMeAndChildAccess makes the child store the string and then run
                ' R_SetChildAccess without an argument, so grandchildren derive their access from
                ' the child's new value.
                loConductor.R_SetMeAndChildAccess(pcAccess)
            Next
        Else
            If _cAccess.Contains("U") Then
                lcAccess = "A,U,D,P,V"
                If _oListConductorChild.Count > 0 Then
                    For Each loConductor In _oListConductorChild
                        loConductor.R_SetMeAndChildAccess("A,U,D,P,V")
                    Next
                End If
            Else
                lcAccess = "V"
                If _oListConductorChild.Count > 0 Then
                    For Each loConductor In _oListConductorChild
                        loConductor.R_SetMeAndChildAccess("V")
                    Next
                End If
            End If
        End If

        'Keep the access of the header conductor and the form menu synchronized
        If _lIsHeader = True Then
            ' Only a header pushes the computed child access to the form, which must implement
            ' R_IFormAccess or the cast throws.
            CType(Me._oForm, R_IFormAccess).R_AccessDetail = lcAccess
        End If

    End Sub
    ''' <summary>
    ''' The order matters: storing the access first means R_SetChildAccess reads the new _cAccess
    ''' when it derives the children's access.
    ''' </summary>
    Private Sub R_SetMeAndChildAccess(pcAccess As String) Implements R_IConductor.R_SetMeAndChildAccess
        R_SetMeAccess(pcAccess)
        R_SetChildAccess()

    End Sub

    ''' <summary>
    ''' A Nothing or blank access changes nothing. Exactly "V" turns every data control's access
    ''' off. Otherwise each control is first turned off, then turned back on when its type's letter
    ''' is present. For example, "A,P,V" enables R_Add and R_Print while R_Edit and R_Delete stay
    ''' off; types with no letter here stay off. Afterwards the data controls are re-notified with
    ''' "normal" so their state reflects the new access.
    ''' </summary>
    Private Sub R_SetButtonDataControlHasAccess() Implements R_IConductor.R_SetButtonDataControlHasAccess
        If _cAccess IsNot Nothing AndAlso _cAccess.Trim <> "" Then
            ' Option Compare Text makes this = test case-insensitive, so "v" also matches, whereas
            ' String.Contains below stays case-sensitive.
            If _cAccess.Trim = "V" Then
                ' The loop variable is typed, so every entry in _oColDataControl must be an
                ' R_UpdSavBase or the cast throws.
                For Each loDataControl As R_UpdSavBase In _oColDataControl
                    loDataControl.R_SetHasAccess(False)
                Next
            Else
                For Each loDataControl As R_UpdSavBase In _oColDataControl
                    loDataControl.R_SetHasAccess(False)

                    If TypeOf loDataControl Is R_Add Then
                        If _cAccess.Contains("A") Then
                            loDataControl.R_SetHasAccess(True)
                        End If
                    End If

                    If TypeOf loDataControl Is R_Edit Then
                        If _cAccess.Contains("U") Then
                            loDataControl.R_SetHasAccess(True)
                        End If
                    End If

                    If TypeOf loDataControl Is R_Delete Then
                        If _cAccess.Contains("D") Then
                            loDataControl.R_SetHasAccess(True)
                        End If
                    End If

                    If TypeOf loDataControl Is R_Print Then
                        If _cAccess.Contains("P") Then
                            loDataControl.R_SetHasAccess(True)
                        End If
                    End If
                Next

            End If

            If _oForm IsNot Nothing Then
                _oForm.SuspendLayout()
            End If
            ' The has-data flag passed to the data controls is true only when the binding source
            ' exists and holds a record.
            Dim llcheck As Boolean = False
            If (_oBindingSource IsNot Nothing AndAlso _oBindingSource.Count > 0) Then
                llcheck = True
            End If
            _SetCol_UpdSav("normal", llcheck)
            If _oForm IsNot Nothing Then
                _oForm.ResumeLayout()
            End If
        End If


    End Sub
    ''' <summary>
    ''' A conductor updates its own group box only when the call comes from another conductor, then
    ''' forwards the call to every child except the one that sent it. Passing Me as sender keeps a
    ''' child from reporting back to this conductor. The walk only goes downward through
    ''' _oListConductorChild.
    ''' </summary>
    Private Sub R_NotifyMeAndChildGroupBox(poSenderConductor As R_IConductor, pcStatus As String) Implements R_IConductor.R_NotifyMeAndChildGroupBox


        If poSenderConductor IsNot Me Then
            If _oR_RadGroupBox IsNot Nothing Then
                _oR_RadGroupBox.NotifyStatus(pcStatus)
            End If
        End If

        For Each loConductor As R_IConductor In _oListConductorChild
            If loConductor IsNot poSenderConductor Then
                loConductor.R_NotifyMeAndChildGroupBox(Me, pcStatus)

            End If
        Next

    End Sub


    ''' <summary>
    ''' It cannot become true while a parent is set; EndInit registers a header conductor as the
    ''' form's R_ConductorHeader.
    ''' </summary>
    <Description("Is this conductor for header")> _
    <Category("Sollania Locking & Access")> _
    <DefaultValue(False)> _
    Public Property R_IsHeader() As Boolean Implements R_IConductor.R_IsHeader
        Get
            Return _lIsHeader
        End Get
        Set(value As Boolean)
            If _oConductorParent Is Nothing Then
                _lIsHeader = value
            Else
                If value Then
                    MsgBox("Cannot set R_IsHeader to true if R_ParentConductor is not nothing", MsgBoxStyle.OkOnly)
                Else
                    _lIsHeader = value
                End If
            End If
        End Set
    End Property
    Private _lIsHeader As Boolean = False

    ''' <summary>
    ''' Holds only the current record: SetCurrentData sets its DataSource to a single entity, so
    ''' Count is 1 while a record is shown and 0 after Clear. Most methods use it without a null
    ''' check, so it must be assigned before any operation.
    ''' </summary>
    <Category("Sollania_Data_Binding")> _
    Public Property R_BindingSource() As BindingSource
        Get
            Return _oBindingSource
        End Get
        Set(value As BindingSource)
            _oBindingSource = value
        End Set
    End Property

    <Category("Sollania RadGroupBox or RadPanel ")> _
    <Description("RadGroupBox or RadPanel to disable when other conductor in add or edit mode")> _
    Public Property R_RadGroupBox() As R_IEnableGroup Implements R_IConductor.R_RadGroupBox
        Get
            Return _oR_RadGroupBox
        End Get
        Set(value As R_IEnableGroup)
            _oR_RadGroupBox = value
        End Set
    End Property
    Private _oR_RadGroupBox As R_IEnableGroup = Nothing


#End Region

    ''' <summary>
    ''' Read-only; only _R_NotifyALL changes the mode.
    ''' </summary>
    Public ReadOnly Property R_Mode() As e_Mode
        Get
            Return _eMode
        End Get
    End Property

    <Browsable(True)> _
    <Category("Sollania")> _
    <DefaultValue(False)> _
    <Description("If set 'true', default confirmation message from framework will be disabled")> _
    Public Property R_DisableDeleteConfirmation() As Boolean
        Get
            Return _lDisableDeleteConfirmation
        End Get
        Set(value As Boolean)
            _lDisableDeleteConfirmation = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so cancel asks nothing unless a form sets this to False.
    ''' </summary>
    <Browsable(True)> _
    <Category("Sollania")> _
    <DefaultValue(True)> _
    <Description("If set 'true', default confirmation message from framework will be disabled")> _
    Public Property R_DisableCancelConfirmation() As Boolean
        Get
            Return _lDisableCancelConfirmation
        End Get
        Set(value As Boolean)
            _lDisableCancelConfirmation = value
        End Set
    End Property

    <Browsable(True)> _
    <Category("Sollania")> _
    <DefaultValue(False)> _
    <Description("Set 'true' for Auto increment Identity")> _
    Public Property R_IsAutoIncrementIdentity() As Boolean
        Get
            Return _lAutoIncrement
        End Get
        Set(value As Boolean)
            _lAutoIncrement = value
        End Set
    End Property

    <Category("Sollania")> _
    <Browsable(True)> _
    <DefaultValue(False)> _
    <Description("If set 'true', default data not found message from framework will be disabled")> _
    Public Property R_DisableDataNotFound() As Boolean
        Get
            Return _DisableDataNotFound
        End Get
        Set(value As Boolean)
            _DisableDataNotFound = value
        End Set
    End Property

    ''' <summary>
    ''' Public find entry point: it always raises R_ServiceGetRecord, whatever the mode, and raises
    ''' R_EvaluateEntity when a record comes back.
    ''' </summary>
    Public Sub R_GetEntity(poEntity As Object)
        Dim loEx As New R_Exception
        Try
            _GetEntityInternal(poEntity, True)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If


    End Sub

    ''' <summary>
    ''' Passing a sender makes _GetEntityInternal skip the service while the mode is still None,
    ''' meaning before R_INIT has run.
    ''' </summary>
    Friend Sub R_GetEntity(poEntity As Object, poSender As Object)
        Dim loEx As New R_Exception
        Try
            _GetEntityInternal(poEntity, True, poSender)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If


    End Sub

    ''' <summary>
    ''' The "init" status puts the conductor in normal mode with the add, edit and has-data sets off
    ''' and the "other" set on; unlike the other statuses, it is not forwarded to the form.
    ''' </summary>
    Public Sub R_INIT()

        Dim loEx As New R_Exception
        Try
            _R_NotifyALL("init")

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Clears the binding source and notifies "normal", so the has-data controls are switched off.
    ''' </summary>
    Public Sub R_EmptyEntity()
        _EmptyEntity()
    End Sub

    ''' <summary>
    ''' Applies only to a header: if a record is shown, it marks the form as unlocked and releases
    ''' the lock on a clone of that record. Failures appear in a MsgBox, not through
    ''' R_DisplayException.
    ''' </summary>
    Public Sub R_ReturnFindUnlock()

        If _lIsHeader = True Then
            Dim loFormB As R_FormBase = _oForm
            Dim llRetVal As Boolean

            Try

                If R_GetCurrentData() IsNot Nothing Then
                    loFormB.R_SetAlreadyLocked(False)
                    llRetVal = False
                    loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, R_CloneCurrentData, llRetVal)
                End If

            Catch ex As Exception
                MsgBox("R_ReturnFindUnlock - " & ex.Message)
            End Try

            loFormB = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Called from designer-generated code. The collections accept any object, and only _SetCol
    ''' decides how each entry is switched; the other Collect* methods below work the same way for
    ''' their own collections.
    ''' </summary>
    <Browsable(False)> _
    Public Sub CollectADD(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColEnableAdd.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    <Browsable(False)> _
    Public Sub CollectEDIT(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColEnableEdit.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    <Browsable(False)> _
    Public Sub CollectHASDATA(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColEnableHasData.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    <Browsable(False)> _
    Public Sub CollectOTHER(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColEnableOther.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    <Browsable(False)> _
    Public Sub CollectUPDSAV(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColDataControl.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub


    <Browsable(False)> _
    Public Sub CollectGRID(ColObject As Object)
        Dim loEx As New R_Exception
        Try
            _oColGrid.Add(ColObject)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub


    <Browsable(False)> _
    Public Sub CollectErrorProvider(ColObject As Object)

        Dim loEx As New R_Exception
        Try
            _oColErrProvider.Add(ColObject)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub


    ''' <summary>
    ''' Binds the given entity, copies it into the current row of each Navigator grid, raises
    ''' R_Display with a clone, and notifies "normal".
    ''' </summary>
    Public Sub _SetEntity(poCurrentEntity As Object)

        Dim loEx As New R_Exception
        Dim loCurrentEntity As Object
        loCurrentEntity = poCurrentEntity

        Dim loClone As Object = Nothing
        Try

            Call SetCurrentData(loCurrentEntity)

            'Jika ada Grid
            If _oColGrid.Count > 0 Then
                Dim loGrid As R_RadGridView
                For Each loGrid In _oColGrid
                    Dim loLocGrid As R_RadGridView = loGrid
                    If loLocGrid.R_GridType = R_eGridType.Navigator Then
                        Dim loTempCurrEntity As Object = Nothing
                        Dim loTempGridEntity As Object = Nothing
                        Dim loCurrEntityType As Type
                        Dim loGridEntityType As Type
                        Dim lcMemberName As String
                        Dim loValue As Object
                        Dim loProperty As Reflection.PropertyInfo

                        lcMemberName = ""
                        loGridEntityType = Nothing

                        ' The clone is taken after SetCurrentData, so it reflects the new entity.
                        ' If it is Nothing (the entity was Nothing and the binding source was
                        ' cleared), Exit For leaves the whole grid loop and later grids are not
                        ' updated.
                        loTempGridEntity = R_CloneCurrentData()

                        If loTempGridEntity Is Nothing Then
                            Exit For
                        End If

                        ' A handler may fill the second argument with the entity whose properties
                        ' are copied; if it leaves it Nothing, the entity passed to _SetEntity is
                        ' used instead.
                        RaiseEvent R_ConvertToGridEntity(loTempGridEntity, loTempCurrEntity)
                        If loTempCurrEntity Is Nothing Then
                            loTempCurrEntity = loCurrentEntity
                        End If

                        loCurrEntityType = loTempCurrEntity.GetType

                        ' Copies by name: every public property of the grid's current row type is
                        ' read from the same-named property of the source. For example, a row with
                        ' Code and Name taken from a source with Code, Name and Address copies
                        ' Code and Name and ignores Address. A source without Name makes
                        ' GetProperty return Nothing, so GetValue throws and the catch below
                        ' reports it. A read-only row property makes SetValue throw.
                        loGridEntityType = CType(loLocGrid.DataSource, BindingSource).Current.GetType
                        For Each loProperty In loGridEntityType.GetProperties()
                            lcMemberName = loProperty.Name.Trim()
                            loValue = loCurrEntityType.GetProperty(lcMemberName).GetValue(loTempCurrEntity, Nothing)
                            loProperty.SetValue(CType(loLocGrid.DataSource, BindingSource).Current, loValue, Nothing)
                        Next

                        ' ResetCurrentItem raises ListChanged for the row so the grid shows the
                        ' copied values.
                        CType(loLocGrid.DataSource, BindingSource).ResetCurrentItem()

                    End If
                Next
            End If

            ' Handlers get a clone, not the bound object, for display.
            loClone = R_CloneCurrentData()

            RaiseEvent R_Display(loClone, e_Mode.NormalMode)

            _R_NotifyALL("normal")

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

#Region "Private Method"

    ''' <summary>
    ''' Runs the add sequence: save the rollback state, let R_BeforeAdd veto, settle locks, notify
    ''' "add", create the new object with AddNew, let R_AfterAdd adjust it, bind it and display it.
    ''' </summary>
    Public Sub _ADD()

        Dim loEx As New R_Exception
        Dim loClone As Object = Nothing
        Dim lcOldStatus As String = ""

        Try

            ' The old status and a clone of the current record are what every veto or failure path
            ' restores.
            lcOldStatus = _sProcessStatus
            _oOldEntity = R_CloneCurrentData()

            Dim llCancel As Boolean = False
            RaiseEvent R_BeforeAdd(llCancel)

            If llCancel Then
                ' A veto rebinds the clone, so after this the binding source holds a copy rather
                ' than the object that was shown before.
                SetCurrentData(_oOldEntity)
                _R_NotifyALL(lcOldStatus)
                Exit Sub
            End If

            'Check isheader??If not header,then rebind dengan clone from header
            Try

                Dim loFormB As R_FormBase = _oForm
                Dim llRetVal As Boolean
                Dim loObjClone As Object

                ' A header that locked its record at find time releases that lock, because a new
                ' record is not locked until _SAVE. A detail conductor on a form that does not
                ' lock at find time locks the header's record now. A refusal raises the EFC019
                ' message, rolls back and leaves the method through Exit Sub without calling
                ' _LockException.
                If _lIsHeader = True Then

                    If loFormB.R_FindWithLock AndAlso R_GetCurrentData() IsNot Nothing Then

                        loFormB.R_SetAlreadyLocked(False)
                        llRetVal = False
                        loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, R_CloneCurrentData, llRetVal)

                    End If

                Else

                    If loFormB.R_FindWithLock = False Then

                        Try
                            llRetVal = False
                            loObjClone = Nothing

                            If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                                loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                            End If

                            loFormB.R_LockUnlockSub(R_eLockUnlock.Lock, loObjClone, llRetVal)

                            If llRetVal Then
                                loFormB.R_SetAlreadyLocked(True)
                            Else
                                loFormB.R_SetAlreadyLocked(False)
                                Throw New Exception(R_ExternalException.R_GetClassError("EFC019", "", "", "").ErrDescp)

                            End If

                        Catch ex As Exception
                            MsgBox("CONDUCTOR._ADD - " & ex.Message)
                            SetCurrentData(_oOldEntity)
                            _R_NotifyALL(lcOldStatus)
                            Exit Sub

                        End Try

                    End If
                End If

                loFormB = Nothing
            Catch ex As Exception
                MsgBox("CONDUCTOR._ADD - " & ex.Message)
            End Try

            ' Notifying before AddNew means the has-data flag is computed from the record shown
            ' before the add, and _eMode is AddMode when R_Display runs.
            _R_NotifyALL("add")

            ' The new row is taken from AddNew itself: Mono's BindingSource does not move Current to it.
            Dim ploSender As Object = _oBindingSource.AddNew()
            ' R_AfterAdd takes the new object ByRef, so a handler can replace it or fill defaults;
            ' whatever it leaves becomes the single bound record.
            RaiseEvent R_AfterAdd(ploSender)
            SetCurrentData(ploSender)

            loClone = R_CloneCurrentData()

            'Call Event Display
            RaiseEvent R_Display(loClone, _eMode)

            ' Marks the hosting dock window and the form as busy with a CRUD operation, and makes
            ' a fresh key GUID when auto increment is on.
            _SetEnablePredefined(True)
            _oForm.R_IsCRUDActive = True
            _SetAddGUID()

        Catch ex As Exception
            ' On failure the previous record and status come back, and _LockException brings the
            ' lock state back in line with R_FindWithLock.
            _SetEnablePredefined(False)
            loEx.Add(ex)
            SetCurrentData(_oOldEntity)
            _R_NotifyALL(lcOldStatus)
            _LockException()
            _oForm.R_IsCRUDActive = False
        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Runs the edit sequence: save the rollback state, let R_BeforeEdit veto, notify "edit" and
    ''' display, then lock unless the form already locked at find time. A refused lock (EFC020)
    ''' restores the previous record and status.
    ''' </summary>
    Public Sub _EDIT()

        Dim loEx As New R_Exception
        Dim loClone As Object = Nothing

        Dim lcOldStatus As String = ""

        Dim loLockStatus As R_eLockUnlock = R_eLockUnlock.Lock

        Try

            lcOldStatus = _sProcessStatus
            _oOldEntity = R_CloneCurrentData()
            loClone = R_CloneCurrentData()

            Dim llCancel As Boolean = False

            ' R_BeforeEdit gets a clone; setting the cancel flag restores the snapshot and the old
            ' status, and no lock is taken.
            RaiseEvent R_BeforeEdit(loClone, llCancel)

            If llCancel Then
                SetCurrentData(_oOldEntity)
                _R_NotifyALL(lcOldStatus)

            Else
                _R_NotifyALL("edit")

                loClone = R_CloneCurrentData()
                RaiseEvent R_Display(loClone, _eMode)

                'Call Lock
                Try
                    Dim loFormB As R_FormBase = _oForm
                    Dim llRetVal As Boolean
                    Dim loObjClone As Object

                    ' When R_FindWithLock is set, the record was locked during the find, so only
                    ' forms without it lock here: a header locks its own record, a detail locks
                    ' the header's.
                    If loFormB.R_FindWithLock = False Then

                        llRetVal = False
                        loObjClone = Nothing

                        If _lIsHeader = True Then

                            loObjClone = R_CloneCurrentData()

                        Else

                            If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                                loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                            End If

                        End If

                        loFormB.R_LockUnlockSub(loLockStatus, loObjClone, llRetVal)

                        ' A refused lock stops the edit (EFC020), as in the grid.
                        If llRetVal Then
                            loFormB.R_SetAlreadyLocked(True)
                        Else
                            loFormB.R_SetAlreadyLocked(False)
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC020", "", "", "").ErrDescp)
                        End If

                    End If

                    loFormB = Nothing

                    _SetEnablePredefined(True)
                    _oForm.R_IsCRUDActive = True

                Catch ex As Exception

                    ' This inner catch resets the lock flag and records the error, then rolls back
                    ' without calling _LockException, unlike the outer catch below.
                    If loLockStatus = R_eLockUnlock.Lock Then
                        _oForm.R_SetAlreadyLocked(False)
                        loEx.Add(ex)
                    End If

                    SetCurrentData(_oOldEntity)
                    _R_NotifyALL(lcOldStatus)
                    _SetEnablePredefined(False)
                    _oForm.R_IsCRUDActive = False

                End Try

            End If

        Catch ex As Exception
            _SetEnablePredefined(False)
            loEx.Add(ex)
            SetCurrentData(_oOldEntity)
            _R_NotifyALL(lcOldStatus)
            _LockException()
            _oForm.R_IsCRUDActive = False
        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Runs the cancel sequence: optional confirmation, R_BeforeCancel veto, CancelCurrentEdit,
    ''' rebinding of the snapshot taken by _ADD or _EDIT, the "cancel" status, display and clearing
    ''' of error providers. For example, canceling an add made while no record was shown rebinds
    ''' Nothing, which clears the binding source and turns the has-data set off.
    ''' </summary>
    Public Sub _CANCEL()

        Dim loEx As New R_Exception
        Dim llKeepEditing As Boolean = False

        Try
            Dim loClone As Object = Nothing
            Dim llCancel As Boolean = False
            loClone = R_CloneCurrentData()

            'If the cancel confirmation is not disabled, ask the user first
            If Not _lDisableCancelConfirmation Then
                ' Text and caption come from the named resource set in the current UI culture.
                Dim lcMsgbody As String = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "CancelConf", Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                Dim lcMsgHeader As String = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "CancelHeader", Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                If R_RadMessageBox.Show(lcMsgbody, lcMsgHeader, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    llKeepEditing = True
                    Exit Sub
                End If
            End If


            RaiseEvent R_BeforeCancel(loClone, _eMode, llCancel)

            If llCancel Then
                llKeepEditing = True
                Exit Sub
            End If


            _oBindingSource.CurrencyManager.CancelCurrentEdit()

            SetCurrentData(_oOldEntity)
            _R_NotifyALL("cancel")

            loClone = R_CloneCurrentData()
            RaiseEvent R_Display(loClone, _eMode)

            _oForm.R_IsCRUDActive = False

            'if cancel then will clear the cursor focus and error provider
            If _oColErrProvider.Count > 0 Then
                ' Each entry must be an R_ErrorProvider; _ClearControl runs on every one.
                For Each loErrProvider As R_ErrorProvider In _oColErrProvider
                    loErrProvider._ClearControl()
                Next
            End If

        Catch ex As Exception
            loEx.Add(ex)
        Finally
            ' Exit Sub inside the Try still runs this Finally block. When the user answers No, or
            ' R_BeforeCancel sets the cancel flag, the edit stays in place, so the dock window, the
            ' lock and R_IsCRUDActive are left as they are.
            If Not llKeepEditing Then
                ' _LockException runs here only when the cancel went through: with R_FindWithLock
                ' it locks the header record again and restores access, otherwise it releases the
                ' lock.
                _SetEnablePredefined(False)
                _LockException()
                _oForm.R_IsCRUDActive = False
            End If

        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Runs the delete sequence: snapshot, optional confirmation, R_BeforeDelete veto, lock unless
    ''' already locked at find, R_ServiceDelete, clearing of the record and Navigator grid rows,
    ''' display of Nothing, unlock and R_AfterDelete.
    ''' </summary>
    Public Sub _DELETE()

        Dim loEx As New R_Exception
        Dim loGrid As R_RadGridView
        Dim loClone As Object = Nothing

        Dim lcOldStatus As String = ""

        Try

            lcOldStatus = _sProcessStatus

            _oOldEntity = R_CloneCurrentData()
            loClone = R_CloneCurrentData()

            'Jika confirmation delete ON (True)
            If Not _lDisableDeleteConfirmation Then
                Dim lcMsgbody As String = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "DelConf", Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                Dim lcMsgHeader As String = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "DelHeader", Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                ' Answering No rebinds the snapshot and returns before any lock is taken or status
                ' is sent.
                If R_RadMessageBox.Show(lcMsgbody, lcMsgHeader, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    SetCurrentData(_oOldEntity)
                    Return
                End If

            End If

            Dim llCancel As Boolean = False
            RaiseEvent R_BeforeDelete(loClone, llCancel)
            If llCancel = True Then
                SetCurrentData(_oOldEntity)
                _R_NotifyALL(lcOldStatus)
                Return
            End If

            'Check isheader??If not header,then rebind dengan clone from header
            Try
                Dim loFormB As R_FormBase = _oForm
                Dim llRetVal As Boolean
                Dim loObjClone As Object

                ' A detail conductor, or a header on a form without R_FindWithLock, locks before
                ' deleting. A refusal raises EFC021; the inner catch resets the lock flag and
                ' rolls back, then the rethrow reaches the outer catch, which rolls back again and
                ' calls _LockException.
                If loFormB.R_FindWithLock = False Then

                    llRetVal = False
                    loObjClone = Nothing

                    Try

                        If _lIsHeader = True Then

                            loObjClone = R_CloneCurrentData()

                        Else
                            If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                                loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                            End If

                        End If

                        loFormB.R_LockUnlockSub(R_eLockUnlock.Lock, loObjClone, llRetVal)

                        ' A refused lock stops the delete (EFC021), as in the grid.
                        If llRetVal Then
                            loFormB.R_SetAlreadyLocked(True)
                        Else
                            loFormB.R_SetAlreadyLocked(False)
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC021", "", "", "").ErrDescp)
                        End If

                    Catch ex As Exception
                        _oForm.R_SetAlreadyLocked(False)
                        SetCurrentData(_oOldEntity)
                        _R_NotifyALL(lcOldStatus)
                        Throw ex
                    End Try

                End If

                loFormB = Nothing

            Catch ex As Exception
                Throw ex

            End Try

            loClone = R_CloneCurrentData()
            ' The handler gets a clone of the current record; any exception it throws goes to the
            ' outer catch and the record is restored.
            RaiseEvent R_ServiceDelete(loClone)

            'Clear
            _oBindingSource.Clear()

            _R_NotifyALL("remove")

            If _oColGrid.Count > 0 Then
                For Each loGrid In _oColGrid
                    Dim loLocGrid As R_RadGridView = loGrid
                    If loLocGrid.R_GridType = R_eGridType.Navigator Then
                        ' Removes the Navigator grid's current row, assumed to be the one that
                        ' matches the deleted record.
                        CType(loLocGrid.DataSource, BindingSource).RemoveCurrent()
                    End If
                Next
            End If

            loClone = Nothing
            ' The binding source is empty, so R_Display receives Nothing.
            loClone = R_CloneCurrentData()

            'Call Event Display
            RaiseEvent R_Display(loClone, _eMode)

            'Call Unlock Here
            Try
                Dim loFormB As R_FormBase = _oForm
                Dim llRetVal As Boolean
                Dim loObjClone As Object

                ' A header always unlocks here, and because its current record is gone it unlocks
                ' with the snapshot; a detail unlocks the header's record only when it locked it
                ' above.
                If _lIsHeader OrElse loFormB.R_FindWithLock = False Then

                    llRetVal = False
                    loObjClone = Nothing
                    loFormB.R_SetAlreadyLocked(False)

                    If _lIsHeader = True Then
                        loObjClone = _oOldEntity
                    Else
                        If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                            loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                        End If

                    End If

                    loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, loObjClone, llRetVal)

                End If

                loFormB = Nothing
            Catch ex As Exception
                Throw ex
            End Try

            RaiseEvent R_AfterDelete()

        Catch ex As Exception

            loEx.Add(ex)
            SetCurrentData(_oOldEntity)
            _R_NotifyALL(lcOldStatus)
            _LockException()

        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Runs the save sequence: commit pending edits, validate, check error providers, let R_Saving
    ''' adjust the entity, call R_ServiceSave, bind its result, settle access and locks, notify
    ''' "save", update Navigator grids, display and raise R_AfterSave. Validation failures leave the
    ''' conductor in its current mode.
    ''' </summary>
    Public Sub _SAVE()

        Dim loEx As New R_Exception
        Dim llCancel As Boolean
        Dim loEnt As Object = Nothing
        Dim loClone As Object = Nothing
        Dim lcOldStatus As String = ""
        Dim leOldMode As e_Mode
        Dim loGrid As R_RadGridView

        Try

            lcOldStatus = _sProcessStatus
            leOldMode = _eMode

            'Force End Edit
            _oBindingSource.EndEdit()

            loClone = R_CloneCurrentData()

            llCancel = False

            RaiseEvent R_Validation(loClone, _eMode, llCancel)

            If llCancel Then
                ' Exit Try jumps past End Try, so nothing is displayed and the add or edit stays
                ' open.
                Exit Try
            End If

            If _oColErrProvider.Count > 0 Then
                Dim loErrProvider As R_ErrorProvider
                For Each loErrProvider In _oColErrProvider
                    If loErrProvider.R_HasError Then
                        ' The first provider that reports errors supplies its error list as the
                        ' exception to show, and the save stops there.
                        loEx.Add(CType(loErrProvider.GetErrorList(), Exception))
                        Exit Try
                    End If
                Next

            End If

            loEnt = R_CloneCurrentData()

            ' R_Saving takes the entity ByRef; the possibly replaced entity is cloned again before
            ' it goes to the service.
            RaiseEvent R_Saving(loEnt, _eMode)


            loClone = R_Utility.Clone(loEnt)

            ' Passes the auto-increment flag and key to the save service through R_Context.
            ' _SetAddGUID sets the key only during _ADD, so in edit mode it still holds the value
            ' from the latest add.
            R_Context._SetInternalContext("AUTO_INCREMENT_IsAutoIncrement", _lAutoIncrement)
            R_Context._SetInternalContext("AUTO_INCREMENT_KeyGUID", _cAutoIncrementKeyGUID)

            loEnt = Nothing
            RaiseEvent R_ServiceSave(loClone, _eMode, loEnt)

            ' A missing result counts as failure (EFC017): the binding source is cleared and the
            ' mode stays as it was, because no status is sent.
            If loEnt Is Nothing Then

                loEx.Add(R_ExternalException.R_GetClassError("EFC017", "", "", ""))

                SetCurrentData(loEnt)

                Exit Try

            Else
                SetCurrentData(loEnt)

            End If

            Dim loFormB As R_FormBase = Me._oForm
            ' A header takes its access from the form again. After an add its children get full
            ' access, and after an edit they derive theirs from the header's own access.
            If Me._lIsHeader Then
                Me.R_SetMeAccess(loFormB.R_Access)

                If _eMode = e_Mode.AddMode Then
                    Me.R_SetChildAccess("A,U,D,P,V")
                ElseIf _eMode = e_Mode.EditMode Then
                    Me.R_SetChildAccess()
                End If


                If Not Me.R_GetCurrentData Is Nothing Then
                    If loFormB.R_FindWithLock Then
                        'Lock only once for add mode
                        If _eMode = e_Mode.AddMode Then
                            Try
                                Dim llRetVal As Boolean = False
                                loFormB.R_LockUnlockSub(R_eLockUnlock.Lock, Me.R_CloneCurrentData, llRetVal)
                                If llRetVal Then
                                    loFormB.R_SetAlreadyLocked(True)
                                Else
                                    Throw New Exception(R_ExternalException.R_GetClassError("EFC018", "", "", "").ErrDescp)
                                End If
                            Catch ex As Exception
                                loFormB.R_SetAlreadyLocked(False)
                                Me.R_SetMeAndChildAccess("V")
                                MsgBox("CONDUCTOR._SAVE - " & ex.Message)
                            End Try
                        End If

                    Else
                        ' Without R_FindWithLock, the lock _EDIT took is released; an add took
                        ' none, so it needs no unlock.
                        If _eMode = e_Mode.EditMode Then
                            Try
                                loFormB.R_SetAlreadyLocked(False)
                                Dim llRetVal As Boolean = False
                                loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, Me.R_CloneCurrentData, llRetVal)

                            Catch ex As Exception
                                MsgBox("CONDUCTOR._SAVE - " & ex.Message)
                            End Try
                        End If
                    End If
                End If

            Else

                ' A detail conductor releases the header-record lock it took in _ADD or _EDIT,
                ' unless locks are held from find.
                If loFormB.R_FindWithLock = False Then
                    Try
                        loFormB.R_SetAlreadyLocked(False)

                        Dim llRetVal As Boolean = False
                        Dim loObjClone As Object = Nothing

                        If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                            loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                        End If

                        loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, loObjClone, llRetVal)

                    Catch ex As Exception
                        MsgBox("CONDUCTOR._SAVE - " & ex.Message)

                    End Try
                End If

            End If

            loFormB = Nothing

            ' The record is now bound, so "save" turns the has-data set on.
            _R_NotifyALL("save")

            If _oColGrid.Count > 0 Then
                For Each loGrid In _oColGrid
                    Dim loLocGrid As R_RadGridView = loGrid
                    If loLocGrid.R_GridType = R_eGridType.Navigator Then
                        Dim loTempCurrEntity As Object = Nothing
                        Dim loTempGridEntity As Object = Nothing

                        loTempCurrEntity = R_CloneCurrentData()

                        ' Here the conversion runs forward, from the saved record to a grid
                        ' entity; if no handler fills it, the service result loEnt, which is also
                        ' the bound object, is used.
                        RaiseEvent R_ConvertToGridEntity(loTempCurrEntity, loTempGridEntity)
                        If loTempGridEntity Is Nothing Then
                            loTempGridEntity = loEnt
                        End If

                        If leOldMode = e_Mode.AddMode Then
                            ' R_IsFromNavigator is set before Add so the grid can tell this row
                            ' came from the conductor; an edit copies properties into the current
                            ' row by name, with the same rules as _SetEntity.
                            loLocGrid.R_IsFromNavigator = True
                            CType(loLocGrid.DataSource, BindingSource).Add(loTempGridEntity)
                        ElseIf leOldMode = e_Mode.EditMode Then
                            Dim loCurrEntityType As Type
                            Dim loGridEntityType As Type
                            Dim lcMemberName As String = ""
                            Dim loProperty As Reflection.PropertyInfo
                            Dim loValue As Object

                            loCurrEntityType = loTempGridEntity.GetType
                            loGridEntityType = CType(loLocGrid.DataSource, BindingSource).Current.GetType
                            For Each loProperty In loGridEntityType.GetProperties()
                                lcMemberName = loProperty.Name.Trim()
                                loValue = loCurrEntityType.GetProperty(lcMemberName).GetValue(loTempGridEntity, Nothing)
                                loProperty.SetValue(CType(loLocGrid.DataSource, BindingSource).Current, loValue, Nothing)
                            Next

                            CType(loLocGrid.DataSource, BindingSource).ResetCurrentItem()
                        End If
                    End If
                Next
            End If

            loClone = R_CloneCurrentData()

            RaiseEvent R_Display(loClone, _eMode)
            _SetEnablePredefined(False)
            _oForm.R_IsCRUDActive = False

            Try
                ' Errors from R_AfterSave are shown but do not undo the save, which is complete by
                ' this point.
                RaiseEvent R_AfterSave(loClone, leOldMode)
            Catch ex As Exception
                loEx.Add(ex)
            End Try

        Catch ex As Exception
            ' The catch sends the old status again; it rebinds nothing and does not call
            ' _LockException.
            loEx.Add(ex)
            _R_NotifyALL(lcOldStatus)
            _oForm.R_IsCRUDActive = False

        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If


    End Sub

    ''' <summary>
    ''' Stores the button name that _SetCol compares against for R_RadButton controls marked
    ''' R_IsAccess.
    ''' </summary>
    Public Sub R_SetAccessButton(pcAccess As String) Implements R_IConductor.R_SetAccessButton

        cListAccessButton = pcAccess

    End Sub

    ''' <summary>
    ''' Brings the lock state back in line after a failure or cancel. With R_FindWithLock it locks
    ''' the header record again and gives the header tree the form's access, or view-only access if
    ''' the lock is refused (EFC018). Without it, it marks the form unlocked and releases the lock.
    ''' Errors appear through the form.
    ''' </summary>
    Private Sub _LockException()
        Dim loEx As R_Exception = New R_Exception
        Dim llRetVal As Boolean
        Dim loObjClone As Object

        Dim loFormB As R_FormBase = _oForm

        If loFormB.R_FindWithLock = True Then

            Try
                llRetVal = False
                loObjClone = Nothing

                If _lIsHeader = True Then

                    loObjClone = R_CloneCurrentData()

                Else
                    If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                        loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                    End If

                End If

                loFormB.R_LockUnlockSub(R_eLockUnlock.Lock, loObjClone, llRetVal)

                If llRetVal Then
                    loFormB.R_SetAlreadyLocked(True)
                    ' Access is restored through the form's header conductor, so it applies to the
                    ' whole header tree even when a detail conductor called this method.
                    loFormB.R_ConductorHeader.R_SetMeAndChildAccess(loFormB.R_Access)
                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC018", "", "", "").ErrDescp)
                End If

            Catch ex As Exception
                loFormB.R_SetAlreadyLocked(False)
                loFormB.R_ConductorHeader.R_SetMeAndChildAccess("V")
                loEx.Add(ex)

            End Try
        Else

            Try

                llRetVal = False
                loObjClone = Nothing

                loFormB.R_SetAlreadyLocked(False)

                If _lIsHeader Then
                    loObjClone = R_CloneCurrentData()
                Else
                    If loFormB.R_ConductorHeader.R_GetCurrentData() IsNot Nothing Then
                        loObjClone = loFormB.R_ConductorHeader.R_CloneCurrentData
                    End If

                End If

                loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, loObjClone, llRetVal)

            Catch ex As Exception
                loEx.Add(ex)

            End Try

        End If


        If loEx.Haserror Then
            loFormB.R_DisplayException(loEx)
        End If

        loFormB = Nothing

    End Sub

    ''' <summary>
    ''' Central status switch: it records the status, notifies every data control, then sets the
    ''' mode and enable sets. For example, "save" with one record gives NormalMode with add and edit
    ''' off and "other" and has-data on, while "add" gives AddMode with add on and "other" and
    ''' has-data off, leaving the edit set as it was. An unknown status keeps the mode and the four
    ''' sets unchanged but is still sent to data controls and to the form.
    ''' </summary>
    Friend Sub _R_NotifyALL(Status As String)

        Dim loEx As R_Exception = New R_Exception
        Dim llFormHasData As Boolean
        Dim lcStatus As String
        Try

            ' The raw status is stored so callers can send it again on rollback.
            _sProcessStatus = Status
            llFormHasData = False

            'Jika Form sudah ada datanya
            If (_oBindingSource IsNot Nothing AndAlso _oBindingSource.Count > 0) Then
                llFormHasData = True
            End If

            If _oForm IsNot Nothing Then
                ' Layout is suspended while many controls change their enabled state, and resumed
                ' at the end.
                _oForm.SuspendLayout()
            End If

            'Update Control Update Save
            _SetCol_UpdSav(Status, llFormHasData)



            lcStatus = LCase(Status)

            If lcStatus = "init" Then
                _eMode = e_Mode.NormalMode
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_Hasdata(False)

            ElseIf lcStatus = "add" Then
                _eMode = e_Mode.AddMode
                _SetCol_Add(True)
                _SetCol_Other(False)
                _SetCol_Hasdata(False)

            ElseIf lcStatus = "edit" Then
                _eMode = e_Mode.EditMode
                _SetCol_Edit(True)
                _SetCol_Other(False)
                _SetCol_Hasdata(False)

            ElseIf lcStatus = "remove" Then

                _eMode = e_Mode.NormalMode
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_Hasdata(llFormHasData)

            ElseIf lcStatus = "save" Then
                _eMode = e_Mode.NormalMode
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_Hasdata(llFormHasData)

            ElseIf lcStatus = "cancel" Then

                _eMode = e_Mode.NormalMode
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_Hasdata(llFormHasData)

            ElseIf lcStatus = "normal" Then
                _eMode = e_Mode.NormalMode
                _SetCol_Add(False)
                _SetCol_Edit(False)
                _SetCol_Other(True)
                _SetCol_Hasdata(llFormHasData)


            End If

            'Update Check Col UpdSav
            If _eMode = e_Mode.NormalMode Then
                ' The Check events run only in normal mode, after the data controls have set their
                ' own state.
                _CheckCol_UpdSav()
            End If

            ' Every status except "init" goes to the form's _NotifyAllConductor together with this
            ' conductor.
            If _oForm IsNot Nothing AndAlso LCase(Status) <> "init" Then
                CType(_oForm, R_IFormBase)._NotifyAllConductor(Me, Status)
            End If

            If _oForm IsNot Nothing Then
                _oForm.ResumeLayout()
            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Find sequence: a header first releases its lock on the record it shows, R_ServiceGetRecord
    ''' fetches the new record, R_Display and optionally R_EvaluateEntity receive clones, the record
    ''' is bound with "normal", and a header with R_FindWithLock locks it and restores access. Not
    ''' found (EFC017 unless R_DisableDataNotFound) clears the binding source without sending a
    ''' status.
    ''' </summary>
    Private Sub _GetEntityInternal(poEntity As Object, plwithValidation As Boolean, Optional poSender As Object = Nothing)

        Dim loEx As New R_Exception
        Dim lcOldStatus As String = ""

        Dim loOldEnt As Object
        Dim loEntity As Object = Nothing
        Dim loClientEntity As Object
        Try

            lcOldStatus = _sProcessStatus

            loOldEnt = R_CloneCurrentData()

            'Unlock the current record of the header before finding another one
            Dim loFormB As R_FormBase = _oForm

            If _lIsHeader = True Then

                Try

                    If loFormB.R_FindWithLock AndAlso R_GetCurrentData() IsNot Nothing Then

                        loFormB.R_SetAlreadyLocked(False)
                        Dim llRetVal As Boolean = False
                        loFormB.R_LockUnlockSub(R_eLockUnlock.Unlock, R_CloneCurrentData, llRetVal)

                    End If

                Catch ex As Exception
                    MsgBox("_GetEntityInternal - " & ex.Message)
                End Try

            End If

            loFormB = Nothing

            loEntity = Nothing

            ' With a sender and the mode still None, the service is skipped and loEntity stays
            ' Nothing, so the code below clears the binding source and notifies "normal".
            If poSender IsNot Nothing Then

                If _eMode <> e_Mode.None Then

                    RaiseEvent R_ServiceGetRecord(poEntity, loEntity) 'Call Service Find

                    If loEntity Is Nothing Then

                        If _DisableDataNotFound = False Then
                            loEx.Add(R_ExternalException.R_GetClassError("EFC017", "", "", ""))

                        End If

                        SetCurrentData(loEntity)
                        Exit Try

                    Else

                        ' R_Display and R_EvaluateEntity each get a separate clone, so changes
                        ' made for display do not reach the evaluation or the bound record.
                        loClientEntity = R_Utility.Clone(loEntity)
                        RaiseEvent R_Display(loClientEntity, _eMode)

                        If plwithValidation Then

                            loClientEntity = R_Utility.Clone(loEntity)

                            RaiseEvent R_EvaluateEntity(loClientEntity)

                        End If

                    End If

                End If

            Else

                RaiseEvent R_ServiceGetRecord(poEntity, loEntity) 'Call Service Find

                If loEntity Is Nothing Then

                    If _DisableDataNotFound = False Then
                        loEx.Add(R_ExternalException.R_GetClassError("EFC017", "", "", ""))

                    End If

                    SetCurrentData(loEntity)
                    Exit Try

                Else

                    loClientEntity = R_Utility.Clone(loEntity)
                    RaiseEvent R_Display(loClientEntity, _eMode)

                    If plwithValidation Then

                        loClientEntity = R_Utility.Clone(loEntity)
                        RaiseEvent R_EvaluateEntity(loClientEntity)

                    End If

                End If

            End If

            ' The service result itself becomes the bound record.
            SetCurrentData(loEntity)
            _R_NotifyALL("normal")

            If _lIsHeader = True Then

                loFormB = _oForm

                Try

                    ' A refused lock (EFC018) drops the header tree to view-only and shows a
                    ' MsgBox; the record stays bound.
                    If loFormB.R_FindWithLock AndAlso R_GetCurrentData() IsNot Nothing Then
                        Dim llRetVal As Boolean = False

                        loFormB.R_LockUnlockSub(R_eLockUnlock.Lock, R_CloneCurrentData, llRetVal)

                        If llRetVal Then
                            loFormB.R_SetAlreadyLocked(True)
                            Me.R_SetMeAndChildAccess(loFormB.R_Access)
                        Else
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC018", "", "", "").ErrDescp)
                        End If

                    End If

                Catch ex As Exception
                    loFormB.R_SetAlreadyLocked(False)
                    Me.R_SetMeAndChildAccess("V")
                    MsgBox("_GetEntityInternal - " & ex.Message)
                End Try

                loFormB = Nothing

            End If

        Catch ex As Exception
            ' On failure the pre-find clone and the old status come back, and the lock state is
            ' brought in line again.
            loEx.Add(ex)
            SetCurrentData(loOldEnt)
            _R_NotifyALL(lcOldStatus)
            _LockException()

        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Switches each entry by type. TextBox and MaskedTextBox become read-only when status is
    ''' False. R_PredefinedDock gets R_SetHasData. An R_RadButton marked R_IsAccess, when status is
    ''' True, is enabled only if its name equals cListAccessButton and disabled otherwise. For
    ''' example, with "btnApprove" stored, btnApprove turns on and another access button turns off.
    ''' Any other entry gets Enabled through late binding, and an entry without Enabled throws,
    ''' which skips the rest of the collection.
    ''' </summary>
    Private Sub _SetCol(status As Boolean, loColl As Collection)

        Dim loEx As New R_Exception
        Try
            For Each loCon As Object In loColl

                If TypeOf loCon Is TextBox Or TypeOf loCon Is MaskedTextBox Then
                    loCon.ReadOnly = Not status

                ElseIf TypeOf loCon Is R_PredefinedDock Then
                    CType(loCon, R_PredefinedDock).R_SetHasData(status)

                ElseIf TypeOf loCon Is R_RadButton Then

                    If CType(loCon, R_RadButton).R_IsAccess = True Then
                        If status = True Then
                            ' The name comparison follows Option Compare Text and is
                            ' case-insensitive; And evaluates both sides.
                            If Not String.IsNullOrEmpty(cListAccessButton) And CType(loCon, R_RadButton).Name = cListAccessButton Then
                                CType(loCon, R_RadButton).Enabled = status
                            Else
                                CType(loCon, R_RadButton).Enabled = Not status
                            End If
                        Else
                            CType(loCon, R_RadButton).Enabled = status
                        End If
                    Else
                        CType(loCon, R_RadButton).Enabled = status
                    End If

                Else
                    loCon.Enabled = status
                End If
            Next

        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Each _SetCol_* applies the collection first and then raises its event, so a handler sees the
    ''' applied state and may change it further.
    ''' </summary>
    <Browsable(False)> _
    Public Sub _SetCol_Add(status As Boolean)

        _SetCol(status, _oColEnableAdd)
        RaiseEvent R_SetAdd(status)

    End Sub


    <Browsable(False)> _
    Public Sub _SetCol_Edit(status As Boolean)

        _SetCol(status, _oColEnableEdit)
        RaiseEvent R_SetEdit(status)

    End Sub

    <Browsable(False)> _
    Public Sub _SetCol_Hasdata(status As Boolean)

        _SetCol(status, _oColEnableHasData)
        RaiseEvent R_SetHasData(status)

    End Sub

    <Browsable(False)> _
    Public Sub _SetCol_Other(status As Boolean)

        _SetCol(status, _oColEnableOther)
        RaiseEvent R_SetOther(status)

    End Sub

    ''' <summary>
    ''' Each data control is late-bound: it needs NotifyStatus(status, hasData), Enabled and Name,
    ''' or the loop stops and the error appears.
    ''' </summary>
    <Browsable(False)> _
    Private Sub _SetCol_UpdSav(Status As String, NotEmpty As Boolean)

        Dim loEx As New R_Exception

        Try
            For Each loCon As Object In _oColDataControl

                'Every data control implements NotifyStatus(cStatus, NotEmpty)
                loCon.NotifyStatus(Status, NotEmpty)

                _OverwriteSetCol_UpdSav(loCon, Status)


            Next
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Maps the status to a mode ("add" to AddMode, "edit" to EditMode, anything else to
    ''' NormalMode), then lets R_OverwriteEnableDataControl change the control's current Enabled
    ''' value. For example, during "edit" a handler that sets the flag to False for one button keeps
    ''' that button disabled.
    ''' </summary>
    <Browsable(False)> _
    Private Sub _OverwriteSetCol_UpdSav(poControl As Object, pcStatus As String)

        Dim loEx As New R_Exception

        Try

            Dim leMode As e_Mode = e_Mode.NormalMode
            Dim lcStatus As String = LCase(pcStatus)

            If lcStatus = "init" Then
                leMode = e_Mode.NormalMode

            ElseIf lcStatus = "add" Then
                leMode = e_Mode.AddMode

            ElseIf lcStatus = "edit" Then
                leMode = e_Mode.EditMode

            ElseIf lcStatus = "remove" Then

                leMode = e_Mode.NormalMode

            ElseIf lcStatus = "save" Then
                leMode = e_Mode.NormalMode


            ElseIf lcStatus = "cancel" Then

                leMode = e_Mode.NormalMode

            ElseIf lcStatus = "normal" Then
                leMode = e_Mode.NormalMode


            End If

            Dim llEnable As Boolean = poControl.Enabled
            RaiseEvent R_OverwriteEnableDataControl(poControl.Name, leMode, llEnable)
            poControl.Enabled = llEnable

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _oForm.R_DisplayException(loEx)
        End If

    End Sub

    <Browsable(False)> _
    Private Sub _CheckCol_UpdSav()

        ' Every control must convert to RadButton. Types are compared exactly, so a subclass of
        ' R_Add is not checked, and only enabled buttons are asked; a check can disable a button
        ' but never enable one.
        If _eMode <> e_Mode.NormalMode Then
            Return
        End If

        Dim loCon As Object
        Dim lbValid As Boolean
        Dim loType As System.Type
        Dim loControl As RadButton

        For Each loCon In _oColDataControl

            lbValid = True
            loControl = loCon
            loType = loControl.GetType

            If loType = GetType(R_Add) Then
                If loControl.Enabled Then
                    RaiseEvent R_CheckAdd(lbValid)

                    If Not lbValid Then
                        loControl.Enabled = False
                    End If
                End If

            ElseIf loType = GetType(R_Edit) Then
                If loControl.Enabled Then
                    Dim loEntity As Object = R_CloneCurrentData()
                    RaiseEvent R_CheckEdit(loEntity, lbValid)
                    If Not lbValid Then
                        loControl.Enabled = False
                    End If
                End If

            ElseIf loType = GetType(R_Delete) Then
                If loControl.Enabled Then
                    Dim loEntity As Object = R_CloneCurrentData()
                    RaiseEvent R_CheckDelete(loEntity, lbValid)
                    If Not lbValid Then
                        loControl.Enabled = False
                    End If
                End If

            ElseIf loType = GetType(R_Find) Then
                If loControl.Enabled Then
                    RaiseEvent R_CheckFind(lbValid)
                    If Not lbValid Then
                        loControl.Enabled = False
                    End If
                End If

            End If

            loControl = Nothing

        Next
    End Sub

    ''' <summary>
    ''' Clears the record and notifies "normal".
    ''' </summary>
    Private Sub _EmptyEntity()

        SetCurrentData(Nothing)

        _R_NotifyALL("normal")

    End Sub

    ''' <summary>
    ''' Walks four Parent levels up from the form to a RadDock and sets R_IsActive on its active
    ''' R_DocumentWindow. A form that is not hosted that way throws, and the empty catch ignores it.
    ''' </summary>
    Private Sub _SetEnablePredefined(plEnable As Boolean)

        Dim ex As Exception
        Try
            If _oForm.Parent.Parent.Parent IsNot Nothing Then
                Dim loRaddock As RadDock = _oForm.Parent.Parent.Parent.Parent

                Dim loDocumentWindow As R_DocumentWindow = loRaddock.ActiveWindow

                loDocumentWindow.R_IsActive = plEnable

                loRaddock = Nothing
                loDocumentWindow = Nothing

            End If

        Catch ex

        End Try


    End Sub

    ''' <summary>
    ''' Format "N" gives 32 hex digits with no hyphens; the key is blank when auto increment is off.
    ''' </summary>
    Private Sub _SetAddGUID()
        _cAutoIncrementKeyGUID = ""
        If _lAutoIncrement = True Then
            _cAutoIncrementKeyGUID = System.Guid.NewGuid.ToString("N")
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when no record is bound, otherwise the bound object run through
    ''' R_Utility.Clone; most event arguments come from here.
    ''' </summary>
    Private Function R_CloneCurrentData() As Object Implements R_IConductor.R_CloneCurrentData

        Dim loCloneEntity As Object = Nothing

        If _oBindingSource.Count > 0 Then
            loCloneEntity = R_Utility.Clone(_oBindingSource.Current)
        End If

        Return loCloneEntity

    End Function
    ''' <summary>
    ''' Returns the bound object itself, or Nothing when the binding source is empty.
    ''' </summary>
    Private Function R_GetCurrentData() As Object Implements R_IConductor.R_GetCurrentData

        Dim loCurrentEntity As Object = Nothing

        If _oBindingSource.Count > 0 Then
            loCurrentEntity = _oBindingSource.Current
        End If

        Return loCurrentEntity

    End Function
#End Region

    ''' <summary>
    ''' ByRef plValid lets a handler disable the matching button in _CheckCol_UpdSav; ByRef plCancel
    ''' on the Before* events vetoes the step.
    ''' </summary>
    Public Event R_CheckAdd(ByRef plValid As Boolean)

    Public Event R_BeforeAdd(ByRef plCancel As Boolean)
    Public Event R_AfterAdd(ByRef poEntity As Object)

    Public Event R_CheckEdit(poEntity As Object, ByRef plValid As Boolean)
    Public Event R_BeforeEdit(poEntity As Object, ByRef plCancel As Boolean)

    Public Event R_CheckDelete(poEntity As Object, ByRef plValid As Boolean)
    Public Event R_BeforeDelete(poEntity As Object, ByRef plCancel As Boolean)
    Public Event R_AfterDelete()

    Public Event R_Validation(poEntity As Object, peMode As e_Mode, ByRef plCancel As Boolean)
    Public Event R_Saving(ByRef poEntity As Object, peMode As e_Mode)
    Public Event R_AfterSave(poEntity As Object, peMode As e_Mode)

    Public Event R_CheckFind(ByRef plValid As Boolean)

    Public Event R_SetAdd(plEnable As Boolean)
    Public Event R_SetEdit(plEnable As Boolean)
    Public Event R_SetHasData(plEnable As Boolean)
    Public Event R_SetOther(plEnable As Boolean)

    Public Event R_BeforeCancel(ByRef poEntity As Object, peMode As e_Mode, ByRef plCancel As Boolean)
    Public Event R_EvaluateEntity(poEntity As Object)

    Public Event R_Display(poEntity As Object, peMode As e_Mode)
    Public Event R_ConvertToGridEntity(poEntity As Object, ByRef poGridEntity As Object)

    ''' <summary>
    ''' The service events return their result ByRef; a Nothing result means not found for the get,
    ''' or a failed save.
    ''' </summary>
    Public Event R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object)
    Public Event R_ServiceDelete(poEntity As Object)
    Public Event R_ServiceSave(poEntity As Object, peMode As e_Mode, ByRef poEntityResult As Object)

    Public Event R_OverwriteEnableDataControl(pcControlName As String, peMode As e_Mode, ByRef plEnable As Boolean)

    ''' <summary>
    ''' None only exists before the first status; _R_NotifyALL never sets it.
    ''' </summary>
    Public Enum e_Mode
        None = -1
        NormalMode = 0
        AddMode = 1
        EditMode = 2
    End Enum


#Region "Startup"
    Private Sub _Form_Load(sender As Object, e As EventArgs) Handles _oForm.Load
        ' R_INIT runs only while the mode is still None, so a conductor already driven before Load
        ' is not reset.
        If _eMode = e_Mode.None Then
            R_INIT()
        End If
    End Sub


    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

        loLicense = LicenseManager.Validate(GetType(R_Conductor), Me)

    End Sub

    ''' <summary>
    ''' Takes the form from the first Control in the first non-empty collection, in the order add,
    ''' edit, has-data, other, data controls. Because of ElseIf only that one collection is
    ''' searched; if it has no Control, _oForm stays Nothing. FindForm gives Nothing for a control
    ''' not yet on a form, and a form that is not an R_FormBase fails the conversion, which shows a
    ''' MsgBox. A header then registers with the form, and a second header is refused.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit

        If _oForm Is Nothing Then

            Try

                If _oColEnableAdd.Count > 0 Then

                    For Each lo As Object In _oColEnableAdd

                        If TypeOf (lo) Is Control Then
                            _oForm = CType(lo, Control).FindForm
                            Exit For
                        End If

                    Next

                ElseIf _oColEnableEdit.Count > 0 Then

                    'cek panggil dari records
                    For Each lo As Object In _oColEnableEdit

                        If TypeOf (lo) Is Control Then

                            _oForm = CType(lo, Control).FindForm
                            Exit For

                        End If

                    Next

                ElseIf _oColEnableHasData.Count > 0 Then

                    For Each lo As Object In _oColEnableHasData

                        If TypeOf (lo) Is Control Then

                            _oForm = CType(lo, Control).FindForm
                            Exit For

                        End If

                    Next

                ElseIf _oColEnableOther.Count > 0 Then

                    For Each lo As Object In _oColEnableOther


                        If TypeOf (lo) Is Control Then

                            _oForm = CType(lo, Control).FindForm
                            Exit For

                        End If

                    Next

                ElseIf _oColDataControl.Count > 0 Then

                    For Each lo As Object In _oColDataControl


                        If TypeOf (lo) Is Control Then

                            _oForm = CType(lo, Control).FindForm
                            Exit For

                        End If

                    Next

                End If

            Catch ex As Exception
                MsgBox("R_Conductor - End_Init - " & ex.Message)

            End Try

            Try
                If _lIsHeader = True Then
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
                MsgBox("R_Conductor - End_Init - " & ex.Message)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Nothing clears the binding source; any other entity becomes its DataSource, so it holds that
    ''' single object as the current record.
    ''' </summary>
    Private Sub SetCurrentData(loEntity As Object)

        If loEntity Is Nothing Then
            _oBindingSource.Clear()

        Else
            _oBindingSource.DataSource = loEntity

        End If

    End Sub
#End Region


End Class
