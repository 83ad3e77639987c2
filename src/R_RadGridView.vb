' Runs a record life cycle for a grid bound to a BindingSource. When a row becomes current, the
' R_Check events run and each column's ReadOnly is set. The first cell edited fetches the record,
' snapshots it and locks it. Leaving the row validates, saves through the service events and
' copies the result back; Escape rolls back or drops the row. _eGridMode, _lFirstAdd and
' _lFirstEdit carry this state across the handlers, and _CleanUp ends a cycle. Each Allow setting
' is the AND of the designer value captured in EndInit, the event results and the _lAccess flags
' set from outside.
Option Compare Text

Imports System.ComponentModel
Imports System.Reflection
Imports R_Common
Imports R_Deployment
Imports REL_FrontEndResources
Imports Telerik.WinControls.UI

<LicenseProviderAttribute(GetType(R_LicenseProvider))> _
<ToolboxBitmapAttribute(GetType(RadGridView))>
Public Class R_RadGridView
    Inherits RadGridView
    Implements R_IFontType

#Region "Attribute"
#Region "Property"
    ''' <summary>
    ''' Public fields that the source properties fill. The properties also register this grid with
    ''' the conductor; assigning the fields directly does not.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    Private _ADD As Boolean
    Private _EDIT As Boolean
    Private _OTHER As Boolean
    Private _HASDATA As Boolean

    ''' <summary>
    ''' These access flags are Friend and are set outside this file. Every Allow assignment here
    ''' ANDs them in, so a False access flag keeps that action off whatever the event handlers
    ''' decide.
    ''' </summary>
    Friend _lAccessAllowAddNewRow As Boolean
    Friend _lAccessAllowEditRow As Boolean
    Friend _lAccessAllowDeleteRow As Boolean
    ''' <summary>
    ''' Designer values captured in EndInit before MyBase.EndInit. Every DataBindingComplete
    ''' restores the _lAllowGrid flags from them before the R_CheckGrid events can narrow them.
    ''' </summary>
    Friend _lOriginalAllowGridAdd As Boolean
    Friend _lOriginalAllowGridEdit As Boolean
    Friend _lOriginalAllowGridDelete As Boolean
    ''' <summary>
    ''' List-level permissions from the last R_CheckGrid round. They seed the per-row check flags
    ''' and the R_Before flags below.
    ''' </summary>
    Private _lAllowGridAdd As Boolean
    Private _lAllowGridEdit As Boolean
    Private _lAllowGridDelete As Boolean
    Private _lAllowCheckAdd As Boolean
    Private _lAllowCheckEdit As Boolean
    Private _lAllowCheckDelete As Boolean
    Private _lAllowBeforeAdd As Boolean
    Private _lAllowBeforeEdit As Boolean
    Private _lAllowBeforeDelete As Boolean
    ''' <summary>
    ''' These stay True until the first cell of an add or edit begins editing. The record fetch, the
    ''' lock and the conductor notification run only on that first cell, and _CleanUp sets both back
    ''' to True.
    ''' </summary>
    Private _lFirstAdd As Boolean = True
    Private _lFirstEdit As Boolean = True
    ''' <summary>
    ''' Copy of the row taken right after the fetched record was written into it. Escape restores
    ''' the row from it, and RowValidating compares against it to decide whether anything changed.
    ''' </summary>
    Private _oBSOriginalBeforeEdit As Object
    ''' <summary>
    ''' Result of the add save made in RowValidating. UserAddedRow later copies it into the new
    ''' bound item.
    ''' </summary>
    Private _oEntityResult As Object = Nothing

    Private _eGridType As R_eGridType = R_eGridType.Original
    Private _eGridMode As R_eGridMode = R_eGridMode.None

    Private _oListEnableAdd As New List(Of GridViewDataColumn)
    Private _oListEnableEdit As New List(Of GridViewDataColumn)

    Private _oForm As R_FormBase
    ''' <summary>
    ''' Sender and arguments of the last EditorRequired for a look-up column. They are kept so the
    ''' look-up form can be opened and its result returned after the editor call has ended.
    ''' </summary>
    Private _oEditorRequiredSender As Object
    Private _oEditorRequiredEventArguments As EditorRequiredEventArgs
    Dim loLicense As R_License = Nothing
    ''' <summary>
    ''' Exposed as R_DataAdded and set True by UserAddedRow.
    ''' </summary>
    Private _lDataAdded As Boolean = False
    Private _lcNewRowText As String

    Private _lDisableDeleteConfirmation As Boolean = False
    ''' <summary>
    ''' Defaults to True, so Escape cancels without asking unless a form sets this to False.
    ''' </summary>
    Private _lDisableCancelConfirmation As Boolean = True
    ''' <summary>
    ''' Set when focus leaves during add or edit. The next CellValidating cancels once and clears
    ''' it, so the cell is not committed while focus is away.
    ''' </summary>
    Private _lleave As Boolean = False
    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.Reguler
    Private _oOldData As Object = Nothing
    Private tbSubscribed As Boolean = False
    Private _IsFromNavigator As Boolean
    Private _lAutoIncrement As Boolean
    ''' <summary>
    ''' A fresh GUID for each add. It is filled only when auto-increment is on and reaches the save
    ''' service through the internal context.
    ''' </summary>
    Private _cAutoIncrementKeyGUID As String
    ''' <summary>
    ''' Recorded by R_SetCellFocus and exposed as the Friend property R_FocusedColumn.
    ''' </summary>
    Private _FocusedColumn As GridViewColumn
    Private _FilteringMode As R_eGridFilter = R_eGridFilter.Excel
    Private _DirectBinding As Boolean = False
#End Region

#Region "Event Region"
    'Event When Form Need to open LookupForm (call _OpenLookup from lookupBase)
    'Open LookupForm is RadGridView that put in form grid structure (ex: Multicolumn Browse) 
    Public Event R_Before_Open_LookUpForm(ByVal sender As System.Object, ByVal e As Telerik.WinControls.UI.EditorRequiredEventArgs, ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    'Ini buat balikin datanya ke ActiveGrid
    Public Event R_Return_LookUp(ByVal sender As System.Object, ByVal e As Telerik.WinControls.UI.EditorRequiredEventArgs, poReturnObject As Object)
    ''' <summary>
    ''' Check events pass the permission ByRef. The grid seeds it with its current flag, a handler
    ''' may change it, and the grid then ANDs the result with the matching access flag.
    ''' </summary>
    Public Event R_CheckGridAdd(ByVal poEntityCollection As Object, ByRef plAllowGridAdd As Boolean)
    Public Event R_CheckGridEdit(ByVal poEntityCollection As Object, ByRef plAllowGridEdit As Boolean)
    Public Event R_CheckGridDelete(ByVal poEntityCollection As Object, ByRef plAllowGridDelete As Boolean)
    Public Event R_CheckAdd(ByRef plAllowAdd As Boolean)
    Public Event R_CheckEdit(ByVal poEntity As Object, ByRef plAllowEdit As Boolean)
    Public Event R_CheckDelete(ByVal poEntity As Object, ByRef plAllowDelete As Boolean)
    ''' <summary>
    ''' Before events run on the first step of an add, an edit or a delete. A handler that leaves
    ''' the flag False cancels that operation and resets the cycle.
    ''' </summary>
    Public Event R_BeforeAdd(ByRef plAllowAdd As Boolean)
    Public Event R_BeforeEdit(ByVal poEntity As Object, ByRef plAllowEdit As Boolean)
    Public Event R_BeforeDelete(ByVal poEntity As Object, ByRef plAllowDelete As Boolean)
    Public Event R_AfterAdd(ByVal poGridCellCollection As GridViewCellInfoCollection)
    Public Event R_AfterSave(ByVal poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal peGridMode As R_eGridMode)
    Public Event R_AfterDelete()
    ''' <summary>
    ''' Handlers set plCancel and pcError ByRef. pcError is the row's ErrorText, so a message
    ''' written there appears on the row.
    ''' </summary>
    Public Event R_Validation(ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal peGridMode As R_eGridMode, ByRef plCancel As Boolean, ByRef pcError As String)
    ''' <summary>
    ''' In edit mode the handler receives the row's bound item. In add mode it receives a new entity
    ''' built from the cells. It can replace either one ByRef before the save.
    ''' </summary>
    Public Event R_Saving(ByRef poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal peGridMode As R_eGridMode)
    Public Event R_SetAddGridColumn(ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal poGridColumnCollection As GridViewColumnCollection)
    Public Event R_SetEditGridColumn(ByVal poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal poGridColumnCollection As GridViewColumnCollection)
    Public Event R_SetGridColumn(ByVal poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal poGridColumnCollection As GridViewColumnCollection)
    Public Event R_Display(ByVal poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal peGridMode As R_eGridMode)
    Public Event R_Format(ByVal poEntity As Object, ByVal poGridCellCollection As GridViewCellInfoCollection, ByVal peGridMode As R_eGridMode)

    ''' <summary>
    ''' Service events return their results through ByRef parameters. A Nothing result from
    ''' R_ServiceGetRecord or R_ServiceSave stops the flow with an error.
    ''' </summary>
    Public Event R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object)
    Public Event R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object)
    Public Event R_ServiceDelete(poEntity As Object)
    Public Event R_ServiceSave(poEntity As Object, ByVal peGridMode As R_eGridMode, ByRef poEntityResult As Object)

    Public Event R_AfterSaveBatch(poEntity As Object, ByVal poGridRowCollection As GridViewRowCollection)
    Public Event R_ServiceSaveBatch(poEntityCollection As Object)
    Public Event R_CheckBoxValueChanged(plCheckState As Boolean, poCurrentColumn As Object)
    ''' <summary>
    ''' Handlers may return a table of extra rows ByRef; EditorRequired merges it into the column's
    ''' own table.
    ''' </summary>
    Public Event R_SetAutoCompleteData(ByVal poSenderColumn As GridViewColumn, ByRef poDataTable As DataTable)

#End Region

#Region "Deklarasi Function & Sub"

#Region "Designer"
    <Browsable(False)>
    Public Property R_DataAdded As Boolean
        Get
            Return _lDataAdded
        End Get
        Set(value As Boolean)
            _lDataAdded = value
        End Set

    End Property

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource() As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)
            ' Each non-Nothing assignment calls CollectGRID, including a repeat of the same
            ' conductor. Setting Nothing clears the field without a call.
            _Conductor = value
            If _Conductor IsNot Nothing Then
                _Conductor.CollectGRID(Me)
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource() As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' Nothing is ignored, so this field cannot be cleared through the property. A
            ' conductor grid already bound to another grid is refused with a message, and one
            ' already bound to this grid is accepted silently without a second CollectGRID.
            If value IsNot Nothing Then
                If value.R_Grid Is Nothing Then
                    _ConductorGrid = value
                    If _ConductorGrid IsNot Nothing Then
                        _ConductorGrid.CollectGRID(Me)
                    End If
                Else
                    If Not (value.R_Grid Is Me) Then
                        MsgBox("1 Conductor grid can only have 1 grid")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"),
DefaultValue(False)>
    Public Property R_EnableADD() As Boolean
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the auto-complete box, these setters check only R_ConductorSource. A grid
            ' with only a conductor grid source gets the warning and stores nothing.
            If Me._Conductor IsNot Nothing Then
                If Not Me.R_EnableOTHER Then
                    _ADD = value
                    If _ADD Then
                        Me._Conductor.CollectADD(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                End If
            Else
                MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            If Me._Conductor IsNot Nothing Then
                If Not Me.R_EnableOTHER Then
                    _EDIT = value
                    If _EDIT Then
                        Me._Conductor.CollectEDIT(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                End If
            Else
                MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableOTHER() As Boolean
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            If Me._Conductor IsNot Nothing Then
                ' ADD and EDIT must both be False before OTHER can change in either direction.
                If Not Me.R_EnableADD And Not Me.R_EnableEDIT Then
                    _OTHER = value
                    If _OTHER Then
                        Me._Conductor.CollectOTHER(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                End If
            Else
                MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableHASDATA() As Boolean
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            If Me._Conductor IsNot Nothing Then
                _HASDATA = value
                If _HASDATA Then
                    Me._Conductor.CollectHASDATA(Me)
                End If
            Else
                MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania Grid Type"),
    Description("Grid Type of current grid"),
    DefaultValue(R_eGridType.Original)> _
    Public Property R_GridType() As R_eGridType
        Get
            Return Me._eGridType
        End Get
        Set(value As R_eGridType)
            Me._eGridType = value
        End Set
    End Property

    ''' <summary>
    ''' Reports the stock grid's type name so themes written for RadGridView apply to this grid.
    ''' Assignments are ignored.
    ''' </summary>
    Public Overrides Property ThemeClassName As String
        Get
            Return GetType(RadGridView).FullName
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid; R_EnableGrouping exposes the same base value with a default
    ''' of False.
    ''' </summary>
    <Browsable(False)>
    Public Overloads Property EnableGrouping() As Boolean
        Get
            Return MyBase.EnableGrouping
        End Get
        Set(ByVal value As Boolean)
            MyBase.EnableGrouping = value
        End Set
    End Property

    <DefaultValue(False)>
    Public Property R_EnableGrouping() As Boolean
        Get
            Return MyBase.EnableGrouping
        End Get
        Set(ByVal value As Boolean)
            MyBase.EnableGrouping = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden in the same way; R_AutoSizeColumnsMode exposes the same base value with Fill as its
    ''' default.
    ''' </summary>
    <Browsable(False)>
    Public Overloads Property AutoSizeColumnsMode() As GridViewAutoSizeColumnsMode
        Get
            Return MyBase.AutoSizeColumnsMode
        End Get
        Set(ByVal value As GridViewAutoSizeColumnsMode)
            MyBase.AutoSizeColumnsMode = value
        End Set
    End Property

    <DefaultValue(GetType(GridViewAutoSizeColumnsMode), "Fill")>
    Public Property R_AutoSizeColumnsMode() As GridViewAutoSizeColumnsMode
        Get
            Return MyBase.AutoSizeColumnsMode
        End Get
        Set(ByVal value As GridViewAutoSizeColumnsMode)
            MyBase.AutoSizeColumnsMode = value
        End Set
    End Property
#End Region

    <Browsable(False)>
    Public ReadOnly Property R_GridMode() As R_eGridMode
        Get
            Return _eGridMode
        End Get
    End Property

    <Category("Sollania Grid Text"),
    Description("Text on add new row")>
    Public Property R_NewRowText As String
        Get
            Return _lcNewRowText
        End Get
        Set(value As String)
            _lcNewRowText = value
            ' The text is written straight to the master template, so the add row shows it at
            ' once.
            DirectCast(MasterTemplate, GridViewTemplate).NewRowText = _lcNewRowText
        End Set
    End Property

    <Category("Sollania"),
    Browsable(True),
    DefaultValue(False),
    Description("If set 'true', default confirmation message from framework will be disabled")>
    Public Property R_DisableDeleteConfirmation As Boolean
        Get
            Return _lDisableDeleteConfirmation
        End Get
        Set(value As Boolean)
            _lDisableDeleteConfirmation = value
        End Set
    End Property
    <Category("Sollania"),
Browsable(True),
DefaultValue(True),
Description("If set 'true', default confirmation message from framework will be disabled")>
    Public Property R_DisableCancelConfirmation As Boolean
        Get
            Return _lDisableCancelConfirmation
        End Get
        Set(value As Boolean)
            _lDisableCancelConfirmation = value
        End Set
    End Property

    <Category("Sollania Font Type"),
DefaultValue(R_FontTypeEnumeration.eFontType.Reguler),
Description("Font type that will be used in current control.")>
    Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' The font is applied again as soon as the type changes.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    <Browsable(False),
    DefaultValue(False)>
    Public Property R_IsFromNavigator As Boolean
        Get
            Return _IsFromNavigator
        End Get
        Set(value As Boolean)
            _IsFromNavigator = value
        End Set
    End Property

    <Browsable(False)>
    Public Overloads Property EnableFiltering As Boolean
        Get
            Return MyBase.EnableFiltering
        End Get
        Set(value As Boolean)
            MyBase.EnableFiltering = value
        End Set
    End Property

    <DefaultValue(True),
Description("Override property from original EnableFiltering property."),
Browsable(True)>
    Public Property R_EnableFiltering As Boolean
        Get
            Return EnableFiltering
        End Get
        Set(value As Boolean)
            EnableFiltering = value
        End Set
    End Property

    <DefaultValue(False), Description("Set 'true' for Auto increment Identity"),
    Browsable(True),
    Category("Sollania")>
    Public Property R_IsAutoIncrementIdentity As Boolean
        Get
            Return _lAutoIncrement
        End Get
        Set(value As Boolean)
            _lAutoIncrement = value
        End Set
    End Property

    <Browsable(True)>
    <DefaultValue(R_eGridFilter.Excel)> _
    <Description("Set FilteringMode property.")> _
    Public Property R_FilteringMode As R_eGridFilter
        Get
            Return _FilteringMode
        End Get
        Set(value As R_eGridFilter)
            _FilteringMode = value
            ' Excel mode shows header filter buttons and hides the filter row. Any other value
            ' hides the buttons and shows the row.
            If _FilteringMode = R_eGridFilter.Excel Then
                DirectCast(MasterTemplate, GridViewTemplate).ShowHeaderCellButtons = True
                DirectCast(MasterTemplate, GridViewTemplate).ShowFilteringRow = False
            Else
                DirectCast(MasterTemplate, GridViewTemplate).ShowHeaderCellButtons = False
                DirectCast(MasterTemplate, GridViewTemplate).ShowFilteringRow = True
            End If

        End Set
    End Property

    <Obsolete("Not used")>
    <DefaultValue(False)>
    <Description("Set R_DirectBinding property.")>
    <Browsable(True)>
    Public Property R_DirectBinding As Boolean
        Get
            Return _DirectBinding
        End Get
        Set(value As Boolean)
            _DirectBinding = value
        End Set
    End Property

    Friend ReadOnly Property R_FocusedColumn As GridViewColumn
        Get
            Return _FocusedColumn
        End Get
    End Property


#End Region

#Region "Method Region"
    ''' <summary>
    ''' Writes an outside record into the current bound item and repeats the per-row setup that
    ''' CurrentRowChanged does, for Original grids only. Properties are matched by name from the
    ''' bound item's type, and each one must also exist on the entity's type.
    ''' </summary>
    Public Sub _SetEntity(ByVal poCurrentEntity As Object)
        Dim loError As New R_Exception
        Try
            Dim oCurrentData As Object

            ' Needs a current row. Without one this throws, and the error is shown through the
            ' form.
            oCurrentData = CurrentRow.DataBoundItem

            If R_GridType = R_eGridType.Original Then
                Dim lcPropertyName As String = ""
                Dim loObjectType As Type
                Dim loEntityType As Type
                Dim oCurrentObject As Object

                oCurrentObject = poCurrentEntity

                loObjectType = oCurrentData.GetType
                loEntityType = poCurrentEntity.GetType

                For Each loPropInfo As PropertyInfo In loObjectType.GetProperties
                    lcPropertyName = loPropInfo.Name.Trim

                    ' ExtensionData is left out of every reflection copy in this class, so the
                    ' bound item keeps its own value for it.
                    If lcPropertyName <> "ExtensionData" Then
                        Dim loItemValue As Object = loEntityType.GetProperty(lcPropertyName).GetValue(oCurrentObject, Nothing)

                        ' Nothing values are not copied, so a property the entity leaves as
                        ' Nothing keeps the row's old value.
                        If loItemValue IsNot Nothing Then
                            loPropInfo.SetValue(oCurrentData, loItemValue, Nothing)
                        End If
                    End If
                Next

                ' ResetCurrentItem makes the grid redraw the current row from the changed item.
                DirectCast(Me.DataSource, BindingSource).ResetCurrentItem()

                _lAllowCheckEdit = _lAllowGridEdit
                _lAllowCheckDelete = _lAllowGridDelete

                ' Each handler gets its own R_Utility.Clone result of the bound item; only the
                ' ByRef flags are read back.
                RaiseEvent R_CheckEdit(R_Common.R_Utility.Clone(CurrentRow.DataBoundItem), _lAllowCheckEdit)
                RaiseEvent R_CheckDelete(R_Common.R_Utility.Clone(CurrentRow.DataBoundItem), _lAllowCheckDelete)

                ' Example: the edit check returns True but edit access is False, so AllowEditRow
                ' ends up False.
                Me.AllowEditRow = _lAllowCheckEdit And _lAccessAllowEditRow
                Me.AllowDeleteRow = _lAllowCheckDelete And _lAccessAllowDeleteRow

                ' Columns are used late-bound. A column that does not expose R_EnableEDIT throws
                ' here, and the rest of the setup is skipped.
                For Each oColumn As Object In Me.Columns
                    oColumn.ReadOnly = Not oColumn.R_EnableEDIT
                Next

                RaiseEvent R_Display(R_Common.R_Utility.Clone(CurrentRow.DataBoundItem), Me.CurrentRow.Cells, Me.R_GridMode)
                RaiseEvent R_SetEditGridColumn(R_Common.R_Utility.Clone(CurrentRow.DataBoundItem), Me.CurrentRow.Cells, Me.Columns)

            End If
        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            _oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Errors are shown through the owning form instead of being thrown to the caller.
    ''' </summary>
    Public Sub R_SetTextLanguageBaseGrid(Optional poGridView As R_RadGridView = Nothing)
        Dim loErr As New R_Exception
        Try
            If poGridView Is Nothing Then
                poGridView = Me
            End If
            _SetTextLanguageBaseGrid(poGridView)
        Catch ex As Exception
            loErr.Add(ex)
        End Try
        If loErr.Haserror Then
            _oForm.R_DisplayException(loErr)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing parameter does nothing at all, and the current rows stay as they are.
    ''' </summary>
    Public Sub R_RefreshGrid(poParameter As Object)
        Dim loError As New R_Exception

        Try
            If poParameter IsNot Nothing Then
                _RefreshGrid(poParameter)
            End If
        Catch ex As Exception
            loError.Add(ex)
        End Try
        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Errors from the batch save handlers are shown through the form, not thrown.
    ''' </summary>
    Public Sub R_SaveBatchClick()
        Dim loError As New R_Exception
        Try
            _SaveBatchClick()
        Catch ex As Exception
            loError.Add(ex)
        End Try
        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Called by the look-up editor element when its browse button is clicked. Handlers choose the
    ''' form and its parameter ByRef; if the form stays Nothing, nothing opens.
    ''' </summary>
    Public Sub R_OnBeforeOpenLookUpForm()
        Dim loForm As R_FormBase = Nothing
        Dim loParam As Object = Nothing
        RaiseEvent R_Before_Open_LookUpForm(Me._oEditorRequiredSender, Me._oEditorRequiredEventArguments, loForm, loParam)

        'Bila form ada, buka 
        Dim poSender = TryCast(Me._oEditorRequiredSender, GridViewEditManager)
        ' poSender has to be the edit manager saved by EditorRequired, because its current column
        ' supplies the title below.
        If Not loForm Is Nothing Then
            loForm.Owner = Me.FindForm
            loForm.StartPosition = FormStartPosition.CenterScreen
            ' The type match is exact, so a subclass of R_GridViewLookUpColumn keeps the form's
            ' own text. An empty R_Title also keeps it.
            If poSender.GridViewElement.CurrentColumn.GetType Is GetType(R_GridViewLookUpColumn) Then
                If Not String.IsNullOrEmpty(DirectCast(poSender.GridViewElement.CurrentColumn, R_GridViewLookUpColumn).R_Title) Then
                    loForm.Text = DirectCast(poSender.GridViewElement.CurrentColumn, R_GridViewLookUpColumn).R_Title
                End If
            End If
            ' The form is initialised as a LookUpGrid form with this grid passed in. That is how
            ' its double-click later finds this grid to return the value.
            DirectCast(loForm, R_IFormBase)._InitFromMaster(loParam, R_eFormModel.LookUpGrid, Nothing, Me)
            ' The owner form stays disabled while the non-modal look-up is open, and
            ' R_OnReturn_LookUp enables it again.
            Me.FindForm.Enabled = False
            loForm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Called from the look-up form when a row is chosen. The owner is enabled again before
    ''' R_Return_LookUp so handlers can work with it, then the current cell reopens its editor so
    ''' the returned value can be committed.
    ''' </summary>
    Friend Sub R_OnReturn_LookUp(ByVal poReturnObject As Object)

        Dim sender As Object = Me._oEditorRequiredSender
        Dim e As EditorRequiredEventArgs = Me._oEditorRequiredEventArguments

        Me.FindForm.Enabled = True

        RaiseEvent R_Return_LookUp(sender, e, poReturnObject)

        _BeginEdit()

    End Sub

    ''' <summary>
    ''' Only records the column; focus is not moved here. A Nothing cell throws a class error.
    ''' </summary>
    Public Sub R_SetCellFocus(ByVal poGridCell As GridViewCellInfo)

        If poGridCell IsNot Nothing Then
            _FocusedColumn = poGridCell.ColumnInfo
        Else
            Throw New Exception(R_ExternalException.R_GetClassError("EFC050", "", "", "").ErrDescp)
        End If

    End Sub

#End Region

#Region "Private"
    ''' <summary>
    ''' Each column must implement R_IResourceLanguage. The first one that does not shows a message
    ''' and ends the loop, so later columns keep their text. Columns with empty header text are
    ''' skipped.
    ''' </summary>
    Private Sub _SetTextLanguageBaseGrid(poGridView As R_RadGridView)

        For Each loCol As GridViewDataColumn In Me.Columns
            Dim loType As Type = loCol.GetType
            ' GetInterface with True matches the interface name case-insensitively.
            If Not loType.GetInterface("R_IResourceLanguage", True) Is Nothing Then
                If Not String.IsNullOrEmpty(loCol.HeaderText) Then
                    R_RadGridViewDataColumnExt.setTextLanguageBased(loCol, DirectCast(loCol, R_IResourceLanguage), Nothing)
                End If
            Else
                MsgBox("Developer Error - You have to use R_DataColumn for R_RadGridView")
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reloads the list from R_ServiceGetListRecord. Adding is off during the reload. At the end it
    ''' is restored to the AND of the designer value, the access flag and the list permission.
    ''' Example: designer True, access True, list permission False gives no add row.
    ''' </summary>
    Private Sub _RefreshGrid(poParameter As Object)
        Dim loError As New R_Exception
        Dim loListEntity As Object = Nothing

        Try
            Me.MasterTemplate.AllowAddNewRow = False

            RaiseEvent R_ServiceGetListRecord(poParameter, loListEntity)

            ' The source is cleared before the result is checked, so a Nothing result leaves the
            ' grid empty.
            DirectCast(Me.DataSource, BindingSource).Clear()

            If loListEntity IsNot Nothing Then
                DirectCast(Me.DataSource, BindingSource).DataSource = loListEntity

                ' loListEntity is used late-bound and must have a count member. An empty list sets
                ' the conductor grid back to Normal.
                If loListEntity.count = 0 Then
                    If _ConductorGrid IsNot Nothing Then
                        _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
                    End If
                End If
            End If

            ' A navigator grid needs a conductor. An empty result empties the conductor's entity,
            ' and no current row passes Nothing to it. Without a conductor this throws.
            If R_GridType = R_eGridType.Navigator Then

                If _Conductor IsNot Nothing Then
                    If loListEntity Is Nothing OrElse loListEntity.count <= 0 Then
                        _Conductor.R_EmptyEntity()
                    End If
                    If Me.CurrentRow Is Nothing Then
                        _Conductor._SetEntity(Nothing)
                    End If

                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC022", "", "", "").ErrDescp)
                End If
            End If

            Me.MasterTemplate.AllowAddNewRow = _lOriginalAllowGridAdd And _lAccessAllowAddNewRow And _lAllowGridAdd

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without a data source. Each event gets a separate R_Utility.Clone result of the
    ''' bound list, and R_AfterSaveBatch's is taken after the save handlers have run.
    ''' </summary>
    Private Sub _SaveBatchClick()
        If Me.DataSource IsNot Nothing Then
            Dim oClone As Object = R_Common.R_Utility.Clone(DirectCast(Me.DataSource, BindingSource).DataSource)
            RaiseEvent R_ServiceSaveBatch(oClone)

            oClone = R_Common.R_Utility.Clone(DirectCast(Me.DataSource, BindingSource).DataSource)
            RaiseEvent R_AfterSaveBatch(oClone, Me.Rows)
        End If
    End Sub

    ''' <summary>
    ''' Ends an add or edit cycle: the mode goes back to Normal and both first-edit flags are set
    ''' again, so the next BeginEdit fetches and locks again. Locks are not released here; callers
    ''' release them.
    ''' </summary>
    Private Sub _CleanUp()
        _eGridMode = R_eGridMode.Normal
        _lFirstAdd = True
        _lFirstEdit = True
        If _ConductorGrid IsNot Nothing Then
            _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
        End If
    End Sub

    ''' <summary>
    ''' Restores the current item from the snapshot taken on the first edit. Unlike the other
    ''' copies, this one also copies ExtensionData and Nothing values, so every property is set
    ''' back. Each property of the item's type must exist on the snapshot type.
    ''' </summary>
    Private Sub _RollBackEdit()

        Dim lType As Type = _oBSOriginalBeforeEdit.GetType
        Dim lcPropName As String = ""
        ' DataSource is used late-bound; Current is the binding source's current item.
        Dim loCurrentData As Object = Me.DataSource.Current
        Dim loEntityType As Type = loCurrentData.GetType

        For Each loPropInfo As PropertyInfo In loEntityType.GetProperties
            lcPropName = loPropInfo.Name.Trim
            Dim loItemValue As Object = lType.GetProperty(lcPropName).GetValue(_oBSOriginalBeforeEdit, Nothing)
            loPropInfo.SetValue(loCurrentData, loItemValue, Nothing)
        Next

    End Sub

    ''' <summary>
    ''' Walks up the parents from the form to the RadDock and sets R_IsActive on its active window.
    ''' Any failure is swallowed, so outside that dock layout this does nothing.
    ''' </summary>
    Private Sub _SetIsActivePredefined(plActive As Boolean)
        Try
            If Me._oForm.Parent.Parent.Parent IsNot Nothing Then
                Dim loRadDock As Telerik.WinControls.UI.Docking.RadDock = DirectCast(Me._oForm.Parent.Parent.Parent.Parent, Telerik.WinControls.UI.Docking.RadDock)
                DirectCast(loRadDock.ActiveWindow, R_DocumentWindow).R_IsActive = plActive

                loRadDock = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cleared on every add; filled with a 32-digit hex GUID (format N has no dashes) only when
    ''' auto-increment is on.
    ''' </summary>
    Private Sub _SetAddGUID()
        _cAutoIncrementKeyGUID = ""
        If _lAutoIncrement Then
            _cAutoIncrementKeyGUID = System.Guid.NewGuid().ToString("N")
        End If
    End Sub

    ''' <summary>
    ''' Reopens the editor on the current row's cell for the current column, found by column name.
    ''' </summary>
    Friend Sub _BeginEdit()
        Me.CurrentRow.Cells(Me.CurrentCell.ColumnInfo.Name).BeginEdit()
    End Sub

    ''' <summary>
    ''' Gets the item type from the binding source's item properties, as the ComponentType of the
    ''' first descriptor. No descriptors gives Nothing, and Activator.CreateInstance then throws in
    ''' the add save.
    ''' </summary>
    Private Function _getBindingSourceType(poBindingSource As BindingSource) As Type
        ' BindingSource implements ITypedList, which is what provides the item descriptors.
        Dim itp As ITypedList = poBindingSource
        Dim pds As PropertyDescriptorCollection = itp.GetItemProperties(Nothing)
        If pds Is Nothing OrElse pds.Count = 0 Then
            Return Nothing
        End If
        Return pds(0).ComponentType.UnderlyingSystemType
    End Function

    ''' <summary>
    ''' Returns True when the two entities differ. Nothing on either side gives False, meaning no
    ''' difference. Different runtime types give True. Otherwise the first public property,
    ''' ExtensionData excepted, whose values do not match ends the loop with True. Errors are
    ''' collected and rethrown.
    ''' </summary>
    Private Function _CheckOldAndNewEntity(poOldData As Object, poNewData As Object) As Boolean
        Dim loError As New R_Exception
        Dim llResult As Boolean, llIsDifferents As Boolean
        Try
            If poOldData IsNot Nothing Then
                If poNewData IsNot Nothing Then

                    ' Types are compared by their full name strings.
                    Dim lcTypeOldData As String = poOldData.GetType.ToString, lcTypeNewData As String = poNewData.GetType.ToString

                    If lcTypeOldData.Equals(lcTypeNewData) Then

                        Dim lcPropertyName As String = ""
                        Dim oPropertyOldData, oPropertyNewData As Object

                        For Each loPropInfo As PropertyInfo In poOldData.GetType.GetProperties
                            lcPropertyName = loPropInfo.Name

                            If lcPropertyName <> "ExtensionData" Then

                                oPropertyOldData = loPropInfo.GetValue(poOldData, Nothing)
                                oPropertyNewData = loPropInfo.GetValue(poNewData, Nothing)

                                ' Values are compared with Object.Equals, so strings that differ
                                ' only in case count as changed, and Nothing differs from "" and
                                ' from 0.
                                If Not Object.Equals(oPropertyOldData, oPropertyNewData) Then
                                    llIsDifferents = True
                                    Exit For
                                End If

                            End If

                        Next

                    Else
                        llIsDifferents = True
                    End If


                End If
            End If

            llResult = llIsDifferents
        Catch ex As Exception
            loError.Add(ex)
        End Try

        loError.ThrowExceptionIfErrors()

        Return llResult

    End Function

#End Region
#End Region

#Region "Event"
    ''' <summary>
    ''' A click on the new row can move the current column to the first editable one.
    ''' </summary>
    Private Sub R_RadGridView_CellClick(sender As Object, e As GridViewCellEventArgs) Handles Me.CellClick
        Dim lbFirstChance As Boolean
        If (TypeOf e.Row Is GridViewNewRowInfo) Then
            ' Read as (_lFirstAdd = False) AndAlso Not ReadOnly. Before an add starts, _lFirstAdd
            ' is True, so the result is False for any column and the jump below happens. During an
            ' add, only a click on a read-only column jumps.
            lbFirstChance = _lFirstAdd = False AndAlso Not e.Column.ReadOnly
            If Not lbFirstChance Then
                ' An exact type check; the TypeOf test above also accepts subclasses of the new
                ' row.
                If e.Row.GetType().Equals(GetType(GridViewNewRowInfo)) Then
                    Dim loCellInfo As GridViewCellInfo
                    For Each loCellInfo In e.Row.Cells
                        If Not loCellInfo.ColumnInfo.ReadOnly Then
                            ' Cells are checked in column order. The first column that is not
                            ' read-only becomes current, and if there is none nothing changes.
                            loCellInfo.ColumnInfo.IsCurrent = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    'Ini buat Cek Look Up di Grid
    Private Sub R_RadGridView_CellDoubleClick(sender As Object, e As GridViewCellEventArgs) Handles Me.CellDoubleClick
        ' On a Find or LookUp form, a double-click passes the row's item to the action button and
        ' closes the form. On a LookUpGrid form it returns the item to the grid that opened it. On
        ' other forms nothing happens.
        Dim loError As New R_Exception

        Try
            ' The form must implement R_IFormBase; otherwise DirectCast throws and the error is
            ' shown through the form.
            If DirectCast(Me.FindForm, R_IFormBase)._getFormModel() = R_eFormModel.Find Or DirectCast(Me.FindForm, R_IFormBase)._getFormModel() = R_eFormModel.LookUp Then

                DirectCast(DirectCast(Me.FindForm, R_IFormBase)._getActionButton(), R_ILookUpAndFindButton)._ReturnLookUpAndFind(Me.DataSource.Current)
                Me.FindForm.Close()
            ElseIf DirectCast(Me.FindForm, R_IFormBase)._getFormModel() = R_eFormModel.LookUpGrid Then
                DirectCast(Me.FindForm, R_IFormBase)._getGridLookUp().R_OnReturn_LookUp(Me.DataSource.Current)
                Me.FindForm.Close()
            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Attached to the date editor's inner text box. When the text becomes blank, the editor value
    ''' is set to null, so clearing the text also clears the date.
    ''' </summary>
    Private Sub TextBoxTextChanged(sender As Object, e As EventArgs)
        ' temporary fix for missing radtimeeditor value change from textbox
        Dim textBoxControl As HostedTextBoxBase = TryCast(sender, HostedTextBoxBase)

        Dim loError As New R_Exception

        Try
            If textBoxControl IsNot Nothing AndAlso String.IsNullOrWhiteSpace(textBoxControl.Text) Then
                Dim editor As RadDateTimeEditor = TryCast(Me.ActiveEditor, RadDateTimeEditor)
                If editor IsNot Nothing Then
                    Dim editorElement = TryCast(editor.EditorElement, RadDateTimeEditorElement)
                    If String.IsNullOrWhiteSpace(CType(editorElement.TextBoxElement.TextBoxItem.TextBoxControl, System.Windows.Forms.TextBox).Text) Then

                        editorElement.SetToNullValue()
                    End If
                End If
            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub
    ''' <summary>
    ''' Raised for each value change of a check box editor, with the current column.
    ''' </summary>
    Private Sub editor_ValueChanged(sender As Object, e As EventArgs)
        Dim editor As RadCheckBoxEditor = TryCast(sender, RadCheckBoxEditor)
        If editor IsNot Nothing Then
            RaiseEvent R_CheckBoxValueChanged(CBool(editor.Value), Me.CurrentColumn)
        End If
    End Sub

    ''' <summary>
    ''' Hooks the editor handlers above to each editor as it opens. Editors are reused, so each
    ''' handler is removed before it is added.
    ''' </summary>
    Private Sub R_RadGridView_CellEditorInitialized(sender As Object, e As GridViewCellEventArgs)
        ' The text and date editors both get tbElement_KeyDown for arrow-key row moves; only text
        ' editors get the apostrophe filter.
        Dim loError As New R_Exception

        Try
            Dim loTextBoxEditor As RadTextBoxEditor = TryCast(e.ActiveEditor, RadTextBoxEditor)
            If loTextBoxEditor IsNot Nothing Then
                Dim loElement As RadTextBoxEditorElement = DirectCast(loTextBoxEditor.EditorElement, RadTextBoxEditorElement)
                RemoveHandler loElement.KeyDown, AddressOf tbElement_KeyDown
                AddHandler loElement.KeyDown, AddressOf tbElement_KeyDown
                RemoveHandler loElement.KeyPress, AddressOf tbElement_KeyPress
                AddHandler loElement.KeyPress, AddressOf tbElement_KeyPress
            End If

            Dim loDateEditor As RadDateTimeEditor = TryCast(e.ActiveEditor, RadDateTimeEditor)
            If loDateEditor IsNot Nothing Then
                Dim loDateElement As RadDateTimeEditorElement = DirectCast(loDateEditor.EditorElement, RadDateTimeEditorElement)
                Dim loTextBox As Control = loDateElement.TextBoxElement.TextBoxItem.TextBoxControl
                ' The inner TextBox's TextChanged is what nulls the date when its text is blanked.
                RemoveHandler loTextBox.TextChanged, AddressOf TextBoxTextChanged
                AddHandler loTextBox.TextChanged, AddressOf TextBoxTextChanged
                RemoveHandler loDateElement.KeyDown, AddressOf tbElement_KeyDown
                AddHandler loDateElement.KeyDown, AddressOf tbElement_KeyDown
            End If

            Dim loCheckBoxEditor As RadCheckBoxEditor = TryCast(e.ActiveEditor, RadCheckBoxEditor)
            If loCheckBoxEditor IsNot Nothing Then
                ' Direct check-box edits report here; select-column toggles are reported from
                ' CellBeginEdit instead, since that edit is cancelled.
                RemoveHandler loCheckBoxEditor.ValueChanged, AddressOf editor_ValueChanged
                AddHandler loCheckBoxEditor.ValueChanged, AddressOf editor_ValueChanged
            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub
    ''' <summary>
    ''' Runs for every cell that is formatted, so R_Format is raised once per cell of each visible
    ''' bound row, each time with a fresh clone. Cells of columns with no FieldName are skipped.
    ''' </summary>
    Private Sub R_RadGridView_CellFormatting(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.CellFormattingEventArgs) Handles Me.CellFormatting
        Dim loError As New R_Exception
        Dim loClass As Object

        Try

            If Not String.IsNullOrEmpty(e.Column.FieldName) Then
                If Not e.Row.DataBoundItem Is Nothing Then
                    loClass = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                    RaiseEvent R_Format(loClass, e.Row.Cells, Me.R_GridMode)
                End If
            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub


    ''' <summary>
    ''' Starts an add or edit on the first cell edited in a row, outside design mode and for grids
    ''' that are not navigators. Later cells of the same row skip the first-step work because the
    ''' first flags are already False. A failure cancels the edit, resets the cycle and releases a
    ''' recorded lock.
    ''' </summary>
    Protected Sub R_RadGridView_CellBeginEdit(sender As Object, e As GridViewCellCancelEventArgs) Handles Me.CellBeginEdit
        If DesignMode = False AndAlso R_GridType <> R_eGridType.Navigator Then
            Dim loError As New R_Exception

            Try

                If TypeOf e.Column Is GridViewMultiComboBoxColumn Then
                    Dim editor As RadMultiColumnComboBoxElement = DirectCast(e.ActiveEditor, RadMultiColumnComboBoxElement)
                    ' Multi-column combo drop-downs size themselves to their content.
                    editor.AutoSizeDropDownToBestFit = True
                End If

                ' The exact runtime type decides the path: the new row starts an add, and a data
                ' or hierarchy row starts an edit.
                If DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewNewRowInfo)) Then
                    If _lFirstAdd Then
                        ' The tag starts out empty, and CellValueChanged sets it to Dirty.
                        ' RowValidating saves an add only when the tag is Dirty.
                        DirectCast(e.Row, GridViewNewRowInfo).Tag = ""
                        _eGridMode = R_eGridMode.Add
                        _lFirstAdd = False
                        ' Seeded from the list permission. A handler that turns it off cancels the
                        ' edit and resets the cycle.
                        _lAllowBeforeAdd = _lAllowGridAdd

                        RaiseEvent R_BeforeAdd(_lAllowBeforeAdd)
                        If Not _lAllowBeforeAdd Then
                            e.Cancel = True
                            _CleanUp()
                            Exit Sub
                        End If

                        ' Only non-batch grids with a conductor grid that is not the header lock
                        ' here, and only when the form does not lock on row entry. The header's
                        ' current record is what gets locked.
                        If R_GridType <> R_eGridType.BatchUpdating Then
                            If _ConductorGrid IsNot Nothing Then
                                Dim loForm As R_FormBase
                                loForm = Me._oForm
                                If Not _ConductorGrid.R_IsHeader Then
                                    If Not loForm.R_FindWithLock Then
                                        Try
                                            Dim llIsLock As Boolean = False
                                            Dim loRecord As Object = Nothing
                                            ' With no current header data, the lock is requested
                                            ' for a Nothing record.
                                            If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                                loRecord = Me._oForm.R_ConductorHeader.R_CloneCurrentData
                                            End If
                                            loForm.R_LockUnlockSub(R_eLockUnlock.Lock, loRecord, llIsLock)
                                            If llIsLock Then
                                                loForm.R_SetAlreadyLocked(True)
                                            Else
                                                loForm.R_SetAlreadyLocked(False)
                                                ' A refused lock records AlreadyLocked as False and
                                                ' throws. The inner Catch cancels the edit, resets
                                                ' the cycle and rethrows to the outer Catch, which
                                                ' shows the error.
                                                Throw New Exception(R_ExternalException.R_GetClassError("EFC019", "", "", "").ErrDescp)
                                            End If
                                        Catch ex As Exception
                                            e.Cancel = True
                                            _CleanUp()
                                            Throw ex
                                        End Try
                                    End If
                                End If
                                loForm = Nothing
                            End If
                        End If

                        If _ConductorGrid IsNot Nothing Then
                            ' The conductor grid is told that an add started, after the lock
                            ' succeeded.
                            _ConductorGrid.R_NotifyAll(R_eGridStatus.Add)
                        End If

                        _SetAddGUID()

                    End If
                ElseIf e.Row.GetType.Equals(GetType(GridViewDataRowInfo)) Or DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewHierarchyRowInfo)) Then
                    ' Check boxes in a select column toggle without entering edit. Edit is
                    ' cancelled, the value is flipped, and both scroll positions are put back
                    ' after EndUpdate.
                    If TypeOf e.Column Is R_GridViewCheckBoxSelectColumn Then
                        If TypeOf e.ActiveEditor Is RadCheckBoxEditor Then
                            Dim iVScrollPos As Integer = TableElement.VScrollBar.Value
                            Dim iHScrollPos As Integer = TableElement.HScrollBar.Value
                            BeginUpdate()
                            e.Cancel = True
                            ' Example: a cell holding False becomes True. CBool(Nothing) is False,
                            ' so an empty cell becomes True.
                            Dim lChecked As Boolean = Not CBool(e.Row.Cells(e.ColumnIndex).Value)
                            Try
                                ' The handler runs before the value is written. If it throws, the
                                ' cell keeps its old value and the error is shown.
                                RaiseEvent R_CheckBoxValueChanged(lChecked, Me.CurrentColumn)
                                e.Row.Cells(e.ColumnIndex).Value = lChecked
                            Catch ex As Exception
                                loError.Add(ex)
                                Me._oForm.R_DisplayException(loError)
                            Finally
                                Me.Invalidate()
                                EndUpdate()
                                TableElement.VScrollBar.Value = iVScrollPos
                                TableElement.HScrollBar.Value = iHScrollPos
                            End Try
                            ' Leaves before the edit cycle, so toggling a select box never fetches
                            ' or locks.
                            Exit Sub
                        End If
                    End If
                    ' First edit in the row: fetch the record, copy it into the bound item, take
                    ' the snapshot, ask R_BeforeEdit, then lock.
                    If _lFirstEdit Then
                        DirectCast(e.Row, GridViewRowInfo).Tag = ""
                        _eGridMode = R_eGridMode.Edit
                        _lFirstEdit = False

                        Dim loGetParameter As Object
                        loGetParameter = R_Common.R_Utility.Clone(e.Row.DataBoundItem)

                        Dim loObjectResult As Object
                        ' loObjectResult stays Nothing unless a handler sets it, so a grid with no
                        ' R_ServiceGetRecord handler cannot start an edit.
                        RaiseEvent R_ServiceGetRecord(loGetParameter, loObjectResult)

                        If loObjectResult Is Nothing Then
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC017", "", "", "").ErrDescp)
                        End If

                        If TypeOf loObjectResult Is IList Then
                            ' A list result is refused; the service must return a single entity.
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC023", "", "", "").ErrDescp)
                        End If

                        Dim oTitleCurrentObject As Object
                        Dim oTitleOldObject As Type

                        Dim loObjectType As Type
                        Dim lcPropertyName As String

                        oTitleCurrentObject = loObjectResult

                        loObjectType = e.Row.DataBoundItem.GetType
                        oTitleOldObject = loObjectResult.GetType

                        lcPropertyName = ""

                        ' Each property of the bound type must exist on the result type. Nothing
                        ' values keep what the row already has.
                        For Each loPropInfo As PropertyInfo In loObjectType.GetProperties
                            lcPropertyName = loPropInfo.Name.Trim

                            If lcPropertyName <> "ExtensionData" Then

                                Dim loItemValue As Object = oTitleOldObject.GetProperty(lcPropertyName).GetValue(oTitleCurrentObject, Nothing)

                                If loItemValue IsNot Nothing Then
                                    loPropInfo.SetValue(e.Row.DataBoundItem, loItemValue, Nothing)
                                End If

                            End If
                        Next

                        ' The snapshot is taken after the fetch, so Escape rolls back to the
                        ' fetched record and not to the older list values.
                        _oBSOriginalBeforeEdit = R_Common.R_Utility.Clone(e.Row.DataBoundItem)

                        _lAllowBeforeEdit = _lAllowGridEdit

                        Dim loParameter As Object
                        loParameter = R_Common.R_Utility.Clone(e.Row.DataBoundItem)

                        RaiseEvent R_BeforeEdit(loParameter, _lAllowBeforeEdit)

                        If Not _lAllowBeforeEdit Then
                            e.Cancel = True
                            _CleanUp()
                            Exit Sub
                        End If

                        If R_GridType <> R_eGridType.BatchUpdating Then
                            If _ConductorGrid IsNot Nothing Then
                                Dim loForm As R_FormBase
                                loForm = Me._oForm
                                ' The lock target is the edited row when this grid is the header,
                                ' and the header's current record otherwise.
                                If Not loForm.R_FindWithLock Then
                                    Try
                                        Dim llIsLock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        If _ConductorGrid.R_IsHeader Then
                                            loRecord = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                                        Else
                                            If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                                loRecord = Me._oForm.R_ConductorHeader.R_CloneCurrentData
                                            End If
                                        End If
                                        loForm.R_LockUnlockSub(R_eLockUnlock.Lock, loRecord, llIsLock)
                                        If llIsLock Then
                                            loForm.R_SetAlreadyLocked(True)
                                        Else
                                            loForm.R_SetAlreadyLocked(False)
                                            Throw New Exception(R_ExternalException.R_GetClassError("EFC020", "", "", "").ErrDescp)
                                        End If
                                    Catch ex As Exception
                                        e.Cancel = True
                                        _CleanUp()
                                        Throw ex
                                    End Try
                                End If
                                loForm = Nothing
                            End If
                        End If

                        If _ConductorGrid IsNot Nothing Then
                            ' The conductor grid hears about the edit only after the fetch,
                            ' R_BeforeEdit and the lock have all succeeded.
                            _ConductorGrid.R_NotifyAll(R_eGridStatus.Edit)
                        End If

                    End If
                End If
                ' Marks the hosting document window active while editing. Escape, a failed begin
                ' and the end of validation clear it again.
                _SetIsActivePredefined(True)
            Catch ex As Exception
                loError.Add(ex)
                ' A refused record (EFC017/EFC023) stops the edit like a refused lock does.
                e.Cancel = True
                _CleanUp()
                Dim loForm As R_FormBase = Me._oForm
                ' Releases only a lock this form has recorded. A header grid unlocks the row only
                ' for data rows, and a detail grid unlocks the header record. Forms that lock on
                ' row entry keep their lock.
                If loForm.R_AlreadyLocked Then
                    If _ConductorGrid IsNot Nothing Then
                        If _ConductorGrid.R_IsHeader Then
                            If loForm.R_FindWithLock Then
                                'Do nothing
                            ElseIf DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewNewRowInfo)) Then
                                'Do Nothing
                            ElseIf DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewDataRowInfo)) Then
                                Try
                                    Dim llIsUnlock As Boolean = False
                                    Dim loRecord As Object = Nothing
                                    loRecord = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                                    loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                    loForm.R_SetAlreadyLocked(False)
                                Catch err As Exception
                                    ' Unlock failures are added to the same error list, so they
                                    ' are shown together with the original error.
                                    loError.Add("001", "GRIDVIEW.CellBeginEdit - Exception - " & err.Message)
                                End Try
                            End If
                        Else
                            If _oForm.R_FindWithLock Then
                                'Do nothing
                            Else ''Nav Master
                                Try
                                    Dim llIsUnlock As Boolean = False
                                    Dim loRecord As Object = Nothing
                                    If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                        loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                    End If

                                    loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                    loForm.R_SetAlreadyLocked(False)
                                Catch err As Exception
                                    loError.Add("002", "GRIDVIEW.CellBeginEdit - Exception - " & err.Message)
                                End Try
                            End If
                        End If
                    End If
                Else
                    'Do Nothing
                End If
                loForm = Nothing
                _SetIsActivePredefined(False)
            End Try
            If loError.Haserror Then
                Me._oForm.R_DisplayException(loError)
            End If
        End If
    End Sub


    Protected Sub R_RadGridView_CurrentRowChanged(sender As Object, e As CurrentRowChangedEventArgs) Handles Me.CurrentRowChanged
        ' And evaluates all three terms. In mode None, before EndInit sets Normal, moving onto the
        ' new row turns adding off.
        If TypeOf e.CurrentRow Is GridViewNewRowInfo And R_GridMode = R_eGridMode.None And Not Me.DesignMode Then
            Me.MasterTemplate.AllowAddNewRow = False
        End If

        If e.CurrentRow IsNot Nothing AndAlso Not Me.DesignMode AndAlso R_GridMode <> R_eGridMode.None Then
            Dim loError As New R_Exception

            Try
                ' Navigator grids hand the row to the conductor, except once right after the
                ' navigator itself moved the row; that flag is used up and cleared here.
                If R_GridType = R_eGridType.Navigator Then
                    If DirectCast(sender, RadGridView).CurrentRow.GetType.Equals(GetType(GridViewDataRowInfo)) Then
                        If _Conductor IsNot Nothing Then
                            If Not _IsFromNavigator Then
                                _Conductor.R_GetEntity(e.CurrentRow.DataBoundItem, Me)
                            Else
                                _IsFromNavigator = False
                            End If
                        Else
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC022", "", "", "").ErrDescp)

                        End If
                    End If
                Else

                    ' Moving to any row in a non-navigator grid puts the mode back to Normal.
                    _eGridMode = R_eGridMode.Normal
                    Dim loCell As Object
                    If DirectCast(sender, RadGridView).CurrentRow.GetType.Equals(GetType(GridViewNewRowInfo)) Then

                        ' Columns and cells are used late-bound. Every column must expose
                        ' R_EnableADD, and every cell's column must implement
                        ' R_IEnableGridViewColumn, or this throws.
                        For Each loCol As Object In Me.Columns
                            loCol.ReadOnly = Not (loCol.R_EnableADD)
                        Next

                        For Each loCell In Me.CurrentRow.Cells
                            loCell.ReadOnly = Not (CType(loCell.ColumnInfo, R_IEnableGridViewColumn).R_EnableADD)
                        Next


                        _lAllowCheckAdd = _lAllowGridAdd

                        RaiseEvent R_CheckAdd(_lAllowCheckAdd)

                        ' The add row follows the per-row check ANDed with access. For example,
                        ' R_CheckAdd returning False hides the add row even when the list allows
                        ' adding.
                        DirectCast(sender, RadGridView).AllowAddNewRow = _lAllowCheckAdd And _lAccessAllowAddNewRow

                        RaiseEvent R_SetAddGridColumn(e.CurrentRow.Cells, Me.Columns)

                    ElseIf DirectCast(sender, RadGridView).CurrentRow.GetType.Equals(GetType(GridViewDataRowInfo)) Then
                        'Di Set Dulu AllowEdit dan AllowDelete
                        If e.CurrentRow.DataBoundItem IsNot Nothing Then

                            ' Seeded from the list-level flags, so a handler can only change what
                            ' is then ANDed with access.
                            _lAllowCheckEdit = _lAllowGridEdit
                            _lAllowCheckDelete = _lAllowGridDelete
                            RaiseEvent R_CheckEdit(R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), _lAllowCheckEdit)
                            RaiseEvent R_CheckDelete(R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), _lAllowCheckDelete)

                            DirectCast(sender, RadGridView).AllowEditRow = _lAllowCheckEdit And _lAccessAllowEditRow
                            DirectCast(sender, RadGridView).AllowDeleteRow = _lAllowCheckDelete And _lAccessAllowDeleteRow

                            For Each loCol As Object In Me.Columns
                                loCol.ReadOnly = Not (loCol.R_EnableEDIT)
                            Next

                            For Each loCell In Me.CurrentRow.Cells
                                loCell.ReadOnly = Not (CType(loCell.ColumnInfo, R_IEnableGridViewColumn).R_EnableEDIT)
                            Next

                            RaiseEvent R_Display(R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), e.CurrentRow.Cells, Me.R_GridMode)
                            RaiseEvent R_SetEditGridColumn(R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), e.CurrentRow.Cells, Me.Columns)

                            ' Header grids on forms that lock on row entry lock each record as it
                            ' becomes current and give the conductor the form's access. Otherwise
                            ' they send an unlock for it. A failed lock sets the conductor and its
                            ' children to "V".
                            If R_GridType <> R_eGridType.BatchUpdating Then
                                If _ConductorGrid IsNot Nothing Then
                                    If _ConductorGrid.R_IsHeader Then
                                        Dim loForm As R_FormBase = Me._oForm
                                        Try
                                            Dim lisLock As Boolean = False
                                            If loForm.R_FindWithLock Then
                                                loForm.R_LockUnlockSub(R_eLockUnlock.Lock, R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), lisLock)
                                                If lisLock Then
                                                    loForm.R_SetAlreadyLocked(True)
                                                    DirectCast(_ConductorGrid, R_IConductor).R_SetMeAndChildAccess(loForm.R_Access)
                                                Else
                                                    Throw New Exception(R_ExternalException.R_GetClassError("EFC018", "", "", "").ErrDescp)
                                                End If
                                            ElseIf Not loForm.R_FindWithLock Then
                                                loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), lisLock)
                                                loForm.R_SetAlreadyLocked(False)
                                            End If
                                        Catch ex As Exception
                                            loForm.R_SetAlreadyLocked(False)
                                            DirectCast(_ConductorGrid, R_IConductor).R_SetMeAndChildAccess("V")
                                            loError.Add(ex)
                                        End Try
                                        loForm = Nothing
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                loError.Add(ex)
            End Try
            If loError.Haserror Then
                ' Errors reset the cycle before they are shown.
                _CleanUp()
                Me._oForm.R_DisplayException(loError)
            End If
        End If

    End Sub

    ''' <summary>
    ''' After each binding in a running grid, the list permissions are restored from the designer
    ''' values and the R_CheckGrid events may narrow them, each ANDed with access. Handlers receive
    ''' a clone of DataSource when there is a current bound row, and of List otherwise.
    ''' </summary>
    Protected Sub R_RadGridView_DataBindingComplete(sender As Object, e As GridViewBindingCompleteEventArgs) Handles Me.DataBindingComplete
        Dim loError As New R_Exception

        Try
            ' Mode None means EndInit has not run yet, so bindings made during initialization skip
            ' the checks.
            If Not Me.DesignMode AndAlso R_GridMode <> R_eGridMode.None Then
                If CurrentRow IsNot Nothing AndAlso Not CurrentRow.DataBoundItem Is Nothing Then
                    Dim loTemp As Object = R_Common.R_Utility.Clone(DirectCast(Me.DataSource, BindingSource).DataSource)

                    _lAllowGridAdd = _lOriginalAllowGridAdd
                    _lAllowGridEdit = _lOriginalAllowGridEdit
                    _lAllowGridDelete = _lOriginalAllowGridDelete

                    RaiseEvent R_CheckGridAdd(loTemp, _lAllowGridAdd)
                    ' Each Allow setting is applied right after its own event, before the next
                    ' event is raised.
                    DirectCast(sender, RadGridView).AllowAddNewRow = _lAllowGridAdd And _lAccessAllowAddNewRow
                    RaiseEvent R_CheckGridEdit(loTemp, _lAllowGridEdit)
                    DirectCast(sender, RadGridView).AllowEditRow = _lAllowGridEdit And _lAccessAllowEditRow
                    RaiseEvent R_CheckGridDelete(loTemp, _lAllowGridDelete)
                    DirectCast(sender, RadGridView).AllowDeleteRow = _lAllowGridDelete And _lAccessAllowDeleteRow

                    If _ConductorGrid IsNot Nothing Then
                        _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
                    End If
                Else
                    Dim loTemp As Object = R_Common.R_Utility.Clone(DirectCast(Me.DataSource, BindingSource).List)
                    _lAllowGridAdd = _lOriginalAllowGridAdd
                    _lAllowGridEdit = _lOriginalAllowGridEdit
                    _lAllowGridDelete = _lOriginalAllowGridDelete

                    RaiseEvent R_CheckGridAdd(loTemp, _lAllowGridAdd)
                    DirectCast(sender, RadGridView).AllowAddNewRow = _lAllowGridAdd And _lAccessAllowAddNewRow
                    RaiseEvent R_CheckGridEdit(loTemp, _lAllowGridEdit)
                    DirectCast(sender, RadGridView).AllowEditRow = _lAllowGridEdit And _lAccessAllowEditRow
                    RaiseEvent R_CheckGridDelete(loTemp, _lAllowGridDelete)
                    DirectCast(sender, RadGridView).AllowDeleteRow = _lAllowGridDelete And _lAccessAllowDeleteRow
                    If _ConductorGrid IsNot Nothing Then
                        _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
                    End If
                End If
            End If

        Catch ex As Exception
            loError.Add(ex)
        Finally
            If Not Me.DesignMode Then
                ' The Finally resets the cycle outside design mode, even when the checks above
                ' were skipped.
                _CleanUp()
            End If
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub


    ''' <summary>
    ''' Sets Add mode before R_AfterAdd, so handlers that fill default cell values see Add. A
    ''' failing handler resets the cycle.
    ''' </summary>
    Protected Sub R_RadGridView_DefaultValuesNeeded(sender As Object, e As GridViewRowEventArgs) Handles Me.DefaultValuesNeeded
        Dim loError As New R_Exception

        Try
            _eGridMode = R_eGridMode.Add

            RaiseEvent R_AfterAdd(e.Row.Cells) 'demi Trigger

        Catch ex As Exception
            loError.Add(ex)
            _CleanUp()
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Chooses editors by the current column's exact type: look-up columns get a read-only browse
    ''' editor, date columns get R_GridViewDateTimeEditor, and auto-complete columns get a drop-down
    ''' fed from a merged table. All other columns keep the default editor.
    ''' </summary>
    Private Sub R_RadGridView_EditorRequired(sender As Object, e As EditorRequiredEventArgs) Handles Me.EditorRequired
        Dim loError As New R_Exception

        Try
            Dim poSender = TryCast(sender, GridViewEditManager)
            If e.EditorType Is GetType(GridBrowseEditor) And (DirectCast(poSender.GridViewElement.CurrentColumn, GridViewColumn).GetType Is GetType(R_GridViewLookUpColumn)) Then
                ' Kept for R_OnBeforeOpenLookUpForm and R_OnReturn_LookUp, which run after this
                ' event has returned.
                Me._oEditorRequiredSender = sender
                Me._oEditorRequiredEventArguments = e
                e.Editor = New R_GridViewLookUpEditor
                Dim loEditor As GridBrowseEditor = DirectCast(e.Editor, GridBrowseEditor)
                Dim loBrowseElement = TryCast(loEditor.EditorElement, GridBrowseEditorElement)
                ' The browse text is read-only, so the value can only come from the look-up form.
                loBrowseElement.ReadOnly = True

            ElseIf e.EditorType Is GetType(RadDateTimeEditor) And (DirectCast(poSender.GridViewElement.CurrentColumn, GridViewColumn).GetType Is GetType(R_GridViewDateTimeColumn)) Then
                ' This editor ends the edit when Right is pressed at the end of its text.
                e.Editor = New R_GridViewDateTimeEditor

            ElseIf e.EditorType Is GetType(RadDropDownListEditor) And (DirectCast(poSender.GridViewElement.CurrentColumn, GridViewColumn).GetType Is GetType(R_GridViewAutoCompleteColumn)) Then

                Dim loCol As R_GridViewAutoCompleteColumn = TryCast(CurrentColumn, R_GridViewAutoCompleteColumn)
                If loCol IsNot Nothing Then
                    loCol.AutoCompleteMode = AutoCompleteMode.Suggest


                    Dim lcFldName As String = loCol.R_FieldName
                    Dim loNewDt As DataTable = Nothing


                    ' Handlers may supply extra rows ByRef. With none, the column keeps its
                    ' current table.
                    RaiseEvent R_SetAutoCompleteData(loCol, loNewDt)

                    If loNewDt IsNot Nothing Then
                        ' The field's column becomes the primary key, so Merge updates rows whose
                        ' key already exists instead of adding duplicates. A row with key A merged
                        ' into a table that already holds A replaces that row's values.
                        loCol.DataSource.PrimaryKey = New DataColumn() {loCol.DataSource.Columns(lcFldName)}
                        loCol.DataSource.Merge(loNewDt)
                    End If

                    e.Editor = New R_GridViewAutoCompleteEditor(lcFldName, loCol.DataSource)
                End If

            End If


        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If

    End Sub

    ''' <summary>
    ''' Escape during an add or edit cancels the row. A new row is cancelled and dropped; a data row
    ''' is restored from the snapshot and its columns are set up again. The Finally then releases
    ''' any recorded lock. PreviewKeyDown holds the same steps.
    ''' </summary>
    Protected Sub R_RadGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If _eGridMode = R_eGridMode.Add OrElse _eGridMode = R_eGridMode.Edit Then
            Dim loError As New R_Exception

            If e.KeyCode = Keys.Escape Then
                Dim llKeepEditing As Boolean = False
                Try
                    ' With the default of True for _lDisableCancelConfirmation, no question is
                    ' asked.
                    If _lDisableCancelConfirmation = False Then
                        Dim lcMsg As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "CancelConf", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                        Dim lcTitle As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "CancelHeader", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                        If R_RadMessageBox.Show(lcMsg, lcTitle, MessageBoxButtons.YesNo) = DialogResult.No Then
                            llKeepEditing = True
                            Exit Try
                        End If
                    End If
                    ' sender is used late-bound here: CurrentRow, ErrorText and DataSource.Count
                    ' are resolved at run time.
                    If Not sender.CurrentRow Is Nothing Then
                        sender.CurrentRow.ErrorText = ""
                        If sender.CurrentRow.GetType().Equals(GetType(GridViewNewRowInfo)) Then
                            ' Mode is Normal before CancelEdit, so RowValidating, which acts only
                            ' in Add or Edit, ignores any validation the cancel raises.
                            _eGridMode = R_eGridMode.Normal
                            DirectCast(sender, R_RadGridView).CancelEdit()
                            DirectCast(sender, R_RadGridView).MasterView.TableAddNewRow.CancelAddNewRow()
                        Else
                            _RollBackEdit()
                            DirectCast(DirectCast(sender, R_RadGridView).DataSource, BindingSource).ResetCurrentItem()

                            Dim loClone As Object = R_Common.R_Utility.Clone(CurrentRow.DataBoundItem)
                            RaiseEvent R_SetEditGridColumn(loClone, CurrentRow.Cells, Columns)
                        End If
                        If _ConductorGrid IsNot Nothing Then
                            _ConductorGrid.R_NotifyAll(R_eGridStatus.Cancel)
                        End If
                        _CleanUp()
                    Else
                        ' With no current row, the mode goes back to Normal only when the source
                        ' is empty.
                        If sender.DataSource.Count = 0 Then
                            _eGridMode = R_eGridMode.Normal
                        End If
                    End If

                Catch ex As Exception
                    loError.Add(ex)
                    _CleanUp()
                Finally
                    'Dim baris dibawah ditambahkan supaya _alreadylock tidak nyangkut (extra Unlock)
                    'Karna sudah diunlock pada saat Masuk Methode ini. (udah diexecute saat masuk rowcancel)

                    Dim loForm As R_FormBase = Me._oForm

                    ' Finally still runs after the user answers No, but then nothing is unlocked.
                    ' It unlocks only when a lock is recorded.
                    If loForm.R_AlreadyLocked AndAlso Not llKeepEditing Then
                        ' The unlock rules are the same as after a failed begin edit.
                        If _ConductorGrid IsNot Nothing Then
                            If _ConductorGrid.R_IsHeader Then
                                If loForm.R_FindWithLock Then
                                    'Do nothing
                                ElseIf sender.CurrentRow.GetType.Equals(GetType(GridViewNewRowInfo)) Then
                                    'Do Nothing
                                ElseIf sender.CurrentRow.GetType.Equals(GetType(GridViewDataRowInfo)) Then
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        loRecord = R_Common.R_Utility.Clone(sender.CurrentRow.DataBoundItem)
                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("001", "GRIDVIEW.KeyUp - " & err.Message)
                                    End Try
                                End If
                            Else
                                If _oForm.R_FindWithLock Then
                                    'Do nothing
                                Else ''Nav Master
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                        End If

                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("002", "GRIDVIEW.KeyUp - " & err.Message)
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        'Do Nothing
                    End If
                    loForm = Nothing
                    ' The window stays marked active when the user chose to keep editing.
                    If Not llKeepEditing Then _SetIsActivePredefined(False)
                End Try
            End If

            If loError.Haserror Then
                Me._oForm.R_DisplayException(loError)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Only Edit mode in grids that are not navigators gets past the first check. For Original
    ''' grids it ends the mode and repeats the per-row checks on the validated data row.
    ''' </summary>
    Private Sub R_RadGridView_RowValidated(sender As Object, e As RowValidatedEventArgs) Handles Me.RowValidated
        If R_GridType = R_eGridType.Navigator OrElse R_GridMode <> R_eGridMode.Edit Then
            Exit Sub
        End If
        Dim loError As New R_Exception

        Try

            If R_GridType = R_eGridType.Original Then
                ' The mode is set to Normal before the row checks, so handlers raised from here
                ' see the edit as finished.
                _eGridMode = R_eGridMode.Normal
                If DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewNewRowInfo)) Then

                ElseIf DirectCast(e.Row, GridViewRowInfo).GetType.Equals(GetType(GridViewDataRowInfo)) Then
                    If Not e.Row.DataBoundItem Is Nothing Then

                        _lAllowCheckEdit = _lAllowGridEdit
                        _lAllowCheckDelete = _lAllowGridDelete

                        Dim oClone As Object = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                        RaiseEvent R_CheckEdit(oClone, _lAllowCheckEdit)
                        oClone = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                        RaiseEvent R_CheckDelete(oClone, _lAllowCheckDelete)

                        DirectCast(sender, RadGridView).AllowEditRow = _lAllowCheckEdit And _lAccessAllowEditRow
                        DirectCast(sender, RadGridView).AllowDeleteRow = _lAllowCheckDelete And _lAccessAllowDeleteRow

                        For Each loCol As Object In Me.Columns
                            loCol.ReadOnly = Not (loCol.R_EnableEDIT)
                        Next

                        oClone = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                        RaiseEvent R_SetEditGridColumn(oClone, e.Row.Cells, Me.Columns)
                    End If
                End If


            End If

        Catch ex As Exception
            loError.Add(ex)
        Finally
            ' The Finally resets the cycle whenever this handler gets past its first check.
            _CleanUp()
        End Try
        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If

    End Sub

    ''' <summary>
    ''' Saves a row that is left in Add or Edit mode in a grid that is not a navigator. The order
    ''' is: change check, confirmation, R_Validation, R_Saving, then the service save and result
    ''' copy for Original grids. A refusal or error cancels, and a cancelled row reopens its editor.
    ''' </summary>
    Protected Sub R_RadGridView_RowValidating(ByVal sender As Object, ByVal e As Telerik.WinControls.UI.RowValidatingEventArgs) Handles Me.RowValidating

        If e.Row IsNot Nothing AndAlso R_GridType <> R_eGridType.Navigator Then
            If R_GridMode = R_eGridMode.Add OrElse R_GridMode = R_eGridMode.Edit Then
                Dim loError As New R_Exception
                Dim llResult As Boolean

                Try
                    If Not e.Row.DataBoundItem Is Nothing Then
                        Dim oDataClone As Object

                        oDataClone = R_Common.R_Utility.Clone(e.Row.DataBoundItem)

                        ' Compares the snapshot with a clone of the row. False (nothing changed,
                        ' or no snapshot) releases the lock and skips saving.
                        llResult = _CheckOldAndNewEntity(Me._oBSOriginalBeforeEdit, oDataClone)

                        If llResult = False Then
                            Dim loForm As R_FormBase
                            loForm = Me._oForm
                            If _ConductorGrid IsNot Nothing AndAlso Not loForm.R_FindWithLock Then
                                Try
                                    Dim llIsUnlock As Boolean = False
                                    Dim loRecord As Object = Nothing
                                    If _ConductorGrid.R_IsHeader Then
                                        loRecord = R_Common.R_Utility.Clone(e.Row.DataBoundItem)
                                    Else
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = Me._oForm.R_ConductorHeader.R_CloneCurrentData
                                        End If
                                    End If
                                    loForm.R_SetAlreadyLocked(False)
                                    loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                Catch err As Exception
                                    loError.Add("01", "GRIDVIEW.RowValidating - " & err.Message)
                                End Try
                            End If

                            loForm = Nothing

                            ' Exit Try skips the save with e.Cancel still False, so the row is
                            ' left without being saved.
                            Exit Try
                        End If
                    End If


                    Dim llCancel As Boolean = False
                    e.Row.ErrorText = ""
                    If R_GridMode = R_eGridMode.Edit Then

                        ' The global save confirmation covers edits and dirty adds. Answering No
                        ' cancels, which sends the user back into the editor further down.
                        If R_GlobalVar.FlagSaveConfirmation = True Then
                            Dim lcMsg As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "SaveConf", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                            Dim lcTitle As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "SaveHeader", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                            Dim loResult As DialogResult = R_RadMessageBox.Show(lcMsg, lcTitle, MessageBoxButtons.YesNo)

                            If loResult = DialogResult.Yes Then

                            ElseIf loResult = DialogResult.No Then
                                e.Cancel = True
                                Exit Try
                            End If
                        End If

                        ' ErrorText is passed ByRef, so a message the handler writes ends up on
                        ' the row.
                        RaiseEvent R_Validation(e.Row.Cells, R_GridMode, llCancel, e.Row.ErrorText)
                    ElseIf R_GridMode = R_eGridMode.Add Then
                        ' An add is saved only when CellValueChanged has marked the row Dirty. An
                        ' untouched new row is dropped: the active flag is cleared, the cycle
                        ' resets and nothing is saved.
                        If e.Row.Tag = "Dirty" Then
                            If R_GlobalVar.FlagSaveConfirmation = True Then
                                Dim lcMsg As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "SaveConf", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                                Dim lcTitle As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "SaveHeader", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                                Dim loResult As DialogResult = R_RadMessageBox.Show(lcMsg, lcTitle, MessageBoxButtons.YesNo)

                                If loResult = DialogResult.Yes Then

                                ElseIf loResult = DialogResult.No Then
                                    e.Cancel = True
                                    Exit Try
                                End If
                            End If

                            RaiseEvent R_Validation(e.Row.Cells, R_GridMode, llCancel, e.Row.ErrorText)

                        Else

                            _SetIsActivePredefined(False)
                            _CleanUp()
                            Exit Try
                        End If
                    End If


                    ' A cancel from R_Validation keeps the row in its editor, and nothing is
                    ' saved.
                    If llCancel Then
                        e.Cancel = llCancel
                        Exit Try
                    End If


                    If R_GridMode = R_eGridMode.Edit Then
                        Dim Data As Object = e.Row.DataBoundItem

                        ' R_Saving can replace Data ByRef; whatever Data then holds is what gets
                        ' cloned, saved and filled from the response.
                        RaiseEvent R_Saving(Data, e.Row.Cells, R_GridMode)

                        If R_GridType = R_eGridType.Original Then
                            Dim loResponseEntity As Object
                            Dim loParameter As Object

                            loParameter = R_Common.R_Utility.Clone(Data)

                            loResponseEntity = Nothing

                            RaiseEvent R_ServiceSave(loParameter, R_GridMode, loResponseEntity)

                            ' A Nothing response is an error. Otherwise its non-Nothing properties
                            ' are copied into Data, and each property of Data's type must exist on
                            ' the response's type.
                            If loResponseEntity Is Nothing Then
                                Throw New Exception(R_ExternalException.R_GetClassError("EFC046", "", "", "").ErrDescp)
                            End If

                            Dim loCurrentObject As Type
                            Dim loOldObject As Type

                            Dim lcPropertyName As String

                            loCurrentObject = Data.GetType
                            loOldObject = loResponseEntity.GetType

                            lcPropertyName = ""

                            For Each loPropInfo As PropertyInfo In loCurrentObject.GetProperties
                                lcPropertyName = loPropInfo.Name.Trim

                                If lcPropertyName <> "ExtensionData" Then
                                    Dim loItemValue As Object = loOldObject.GetProperty(lcPropertyName).GetValue(loResponseEntity, Nothing)

                                    If loItemValue IsNot Nothing Then
                                        loPropInfo.SetValue(Data, loItemValue, Nothing)
                                    End If
                                End If


                            Next


                            If _ConductorGrid IsNot Nothing Then
                                _ConductorGrid.R_NotifyAll(R_eGridStatus.Save)
                            End If

                            Dim loClone As Object = R_Common.R_Utility.Clone(Data)
                            RaiseEvent R_Display(loClone, e.Row.Cells, R_GridMode)

                            loClone = R_Common.R_Utility.Clone(Data)
                            RaiseEvent R_AfterSave(loClone, e.Row.Cells, R_GridMode) 'demi Trigger

                            If R_GridType <> R_eGridType.BatchUpdating Then
                                If _ConductorGrid IsNot Nothing Then
                                    Dim loForm As R_FormBase
                                    loForm = Me._oForm
                                    ' After a header save the conductor gets the form's access and
                                    ' its children get an empty access string. The lock taken at
                                    ' begin edit is then released unless the form locks on row
                                    ' entry.
                                    If _ConductorGrid.R_IsHeader Then
                                        DirectCast(_ConductorGrid, R_IConductor).R_SetMeAccess(loForm.R_Access)
                                        DirectCast(_ConductorGrid, R_IConductor).R_SetChildAccess("")
                                    End If
                                    If Not loForm.R_FindWithLock Then
                                        Try
                                            Dim llIsUnlock As Boolean = False
                                            Dim loRecord As Object = Nothing
                                            If _ConductorGrid.R_IsHeader Then
                                                loRecord = R_Common.R_Utility.Clone(Data)
                                            Else
                                                If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                                    loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                                End If
                                            End If
                                            loForm.R_SetAlreadyLocked(False)
                                            loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        Catch err As Exception
                                            loError.Add("01", "GRIDVIEW.RowValidating - " & err.Message)
                                        End Try
                                    End If
                                    loForm = Nothing
                                End If
                            End If
                        End If
                    ElseIf R_GridMode = R_eGridMode.Add Then
                        ' Adds build a new entity of the bound item type and fill it from the
                        ' cells by FieldName. Cells with Nothing values or no FieldName are
                        ' skipped, and every other FieldName must be a property of that type.
                        Dim loBusinessType As Type
                        Dim loDynamicBusinessEntity As Object
                        Dim loDynamicBusinessType As Type
                        Dim lcPropertyName As String

                        loBusinessType = Me._getBindingSourceType(DirectCast(Me.DataSource, BindingSource))
                        loDynamicBusinessEntity = Activator.CreateInstance(loBusinessType)
                        loDynamicBusinessType = loDynamicBusinessEntity.GetType
                        lcPropertyName = ""

                        For Each loCell As GridViewCellInfo In e.Row.Cells
                            If loCell.Value IsNot Nothing Then
                                lcPropertyName = loCell.ColumnInfo.FieldName.Trim
                                If Not String.IsNullOrEmpty(lcPropertyName) Then
                                    loDynamicBusinessType.GetProperty(lcPropertyName).SetValue(loDynamicBusinessEntity, loCell.Value, Nothing)
                                End If
                            End If
                        Next

                        RaiseEvent R_Saving(loDynamicBusinessEntity, e.Row.Cells, R_GridMode)

                        If R_GridType = R_eGridType.Original Then
                            Dim loTemp As Object

                            loTemp = R_Common.R_Utility.Clone(loDynamicBusinessEntity)

                            ' The auto-increment flag and key reach the service through the
                            ' internal context just before the save, for example True with a
                            ' 32-digit hex key.
                            R_Common.R_Context._SetInternalContext("AUTO_INCREMENT_IsAutoIncrement", _lAutoIncrement)
                            R_Common.R_Context._SetInternalContext("AUTO_INCREMENT_KeyGUID", _cAutoIncrementKeyGUID)

                            _oEntityResult = Nothing
                            ' The result is kept in _oEntityResult. UserAddedRow copies it into
                            ' the new bound item after the grid commits the row.
                            RaiseEvent R_ServiceSave(loTemp, R_GridMode, _oEntityResult)

                            If _oEntityResult Is Nothing Then
                                Throw New Exception(R_ExternalException.R_GetClassError("EFC046", "", "", "").ErrDescp)
                            End If
                        ElseIf R_GridType = R_eGridType.BatchUpdating Then
                            _oEntityResult = Nothing
                            ' Batch adds call no service here; UserAddedRow copies this clone of
                            ' the built entity into the row.
                            _oEntityResult = R_Common.R_Utility.Clone(loDynamicBusinessEntity)
                        End If
                    End If
                    _SetIsActivePredefined(False)
                Catch ex As Exception
                    loError.Add(ex)
                    ' A failed save keeps the row in its editor.
                    e.Cancel = True
                End Try
                If Not llResult And R_GridType = R_eGridType.Original And _eGridMode = R_eGridMode.Edit Then
                    ' An unchanged edit in an Original grid cancels the open editor and clears the
                    ' active flag.
                    DirectCast(sender, R_RadGridView).CancelEdit()
                    _SetIsActivePredefined(False) '20160229 supaya tidak redirty
                End If

                If e.Cancel = True Then
                    ' A cancelled row reopens its editor so the user can correct the value or
                    ' press Escape.
                    DirectCast(sender, R_RadGridView).BeginEdit()
                End If

                If loError.Haserror Then
                    Me._oForm.R_DisplayException(loError)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after the grid commits a new row. Original grids copy the saved result into the new
    ''' bound item, notify Save, raise R_Display and R_AfterSave, and settle locks; batch grids only
    ''' copy the built entity. The Finally resets the cycle.
    ''' </summary>
    Protected Sub R_RadGridView_UserAddedRow(sender As Object, e As GridViewRowEventArgs) Handles Me.UserAddedRow
        Dim loError As New R_Exception

        Try
            ' Sets the add row's non-public MoveToLastRow to True through reflection. If that
            ' property cannot be found, pi is Nothing, the call throws, and the steps after it are
            ' skipped.
            Dim pi As PropertyInfo = GetType(GridViewNewRowInfo).GetProperty("MoveToLastRow", BindingFlags.Instance Or BindingFlags.NonPublic)
            pi.SetValue(Me.MasterView.TableAddNewRow, True, Nothing)

            _lDataAdded = True

            'pas save ke database execute aja, pas grid itu di add
            If R_GridType = R_eGridType.Original Then
                Dim loCurrentObject As Type
                Dim loOldObject As Type

                Dim lcPropertyName As String

                Dim loCurrentData As Object = e.Row.DataBoundItem

                loCurrentObject = loCurrentData.GetType
                ' _oEntityResult comes from RowValidating for this add. Each property of the bound
                ' type must exist on it.
                loOldObject = _oEntityResult.GetType

                lcPropertyName = ""

                For Each loPropInfo As PropertyInfo In loCurrentObject.GetProperties
                    lcPropertyName = loPropInfo.Name.Trim

                    If lcPropertyName <> "ExtensionData" Then
                        Dim loItemValue As Object = loOldObject.GetProperty(lcPropertyName).GetValue(_oEntityResult, Nothing)

                        If Not loItemValue Is Nothing Then
                            loPropInfo.SetValue(loCurrentData, loItemValue, Nothing)
                        End If
                    End If

                Next

                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Save)
                End If

                Dim loClone As Object = R_Common.R_Utility.Clone(loCurrentData)
                RaiseEvent R_Display(loClone, e.Row.Cells, R_GridMode)

                loClone = R_Common.R_Utility.Clone(loCurrentData)
                RaiseEvent R_AfterSave(loClone, e.Row.Cells, R_GridMode) 'demi Trigger

                If R_GridType <> R_eGridType.BatchUpdating Then
                    If _ConductorGrid IsNot Nothing Then
                        Dim loForm As R_FormBase
                        loForm = Me._oForm
                        ' After an add, a header grid gives its children the access "A,U,D,P,V"
                        ' and, on forms that lock on row entry, locks the new row. A refused lock
                        ' sets the conductor and children to "V". Detail grids on other forms
                        ' release the header lock taken at begin edit.
                        If _ConductorGrid.R_IsHeader Then
                            DirectCast(_ConductorGrid, R_IConductor).R_SetMeAccess(loForm.R_Access)
                            DirectCast(_ConductorGrid, R_IConductor).R_SetChildAccess("A,U,D,P,V")
                            If loForm.R_FindWithLock Then
                                Try
                                    Dim llIsLock As Boolean = False
                                    loForm.R_LockUnlockSub(R_eLockUnlock.Lock, R_Common.R_Utility.Clone(e.Row.DataBoundItem), llIsLock)
                                    If llIsLock Then
                                        loForm.R_SetAlreadyLocked(True)
                                    Else
                                        loForm.R_SetAlreadyLocked(False)
                                        DirectCast(_ConductorGrid, R_IConductor).R_SetMeAndChildAccess("V")
                                        Throw New Exception(R_ExternalException.R_GetClassError("EFC040", "", "", "").ErrDescp)
                                    End If
                                Catch ex As Exception
                                    loError.Add("01", "GRIDVIEW.UserAddedRow - " & ex.Message)
                                End Try
                            End If
                        ElseIf Not loForm.R_FindWithLock Then
                            Try
                                Dim llIsLock As Boolean = False
                                Dim loRecord As Object = Nothing
                                If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                    loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                End If
                                loForm.R_SetAlreadyLocked(False)
                                loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsLock)
                            Catch ex As Exception
                                loError.Add("01", "GRIDVIEW.UserAddedRow - " & ex.Message)
                            End Try
                        End If
                        loForm = Nothing
                    End If
                End If

                ' Redraws the row so the copied values appear.
                e.Row.InvalidateRow()

            ElseIf R_GridType = R_eGridType.BatchUpdating Then

                Dim loCurrentObject As Type
                Dim loOldObject As Type

                Dim lcPropertyName As String

                Dim loCurrentData As Object = e.Row.DataBoundItem

                loCurrentObject = loCurrentData.GetType
                loOldObject = _oEntityResult.GetType

                lcPropertyName = ""

                For Each loPropInfo As PropertyInfo In loCurrentObject.GetProperties
                    lcPropertyName = loPropInfo.Name.Trim

                    If lcPropertyName <> "ExtensionData" Then
                        Dim loItemValue As Object = loOldObject.GetProperty(lcPropertyName).GetValue(_oEntityResult, Nothing)

                        If Not loItemValue Is Nothing Then
                            loPropInfo.SetValue(loCurrentData, loItemValue, Nothing)
                        End If
                    End If

                Next

            End If

        Catch ex As Exception
            loError.Add(ex)
        Finally
            _CleanUp()
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Confirms, asks R_BeforeDelete and, for Original grids, locks, calls R_ServiceDelete and
    ''' unlocks. Deleting during Edit mode is refused outright. Only the first of e.Rows is passed
    ''' to the events.
    ''' </summary>
    Protected Sub R_RadGridView_UserDeletingRow(sender As Object, e As GridViewRowCancelEventArgs) Handles Me.UserDeletingRow

        If R_GridType <> R_eGridType.Navigator Then
            Dim loError As New R_Exception
            Dim loClone As Object
            Try
                If R_GridMode = R_eGridMode.Edit Then
                    e.Cancel = True
                    Exit Sub
                End If

                'frontend suka buat data binding ke BO, ke pas dia delete di front end, langsung kesamping akibatnya ada extra data, di bawah itu hati2, takutnya dari bo kosongin data di fill
                loClone = R_Common.R_Utility.Clone(e.Rows(0).DataBoundItem) 'refresh
                ' Seeded from the designer's delete setting, not from the R_CheckGridDelete
                ' result.
                _lAllowBeforeDelete = _lOriginalAllowGridDelete

                ' Unlike cancel, delete confirmation is on by default.
                If _lDisableDeleteConfirmation = False Then
                    Dim lcMsg As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "DelConf", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                    Dim lcTitle As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "DelHeader", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                    If R_RadMessageBox.Show(lcMsg, lcTitle, MessageBoxButtons.YesNo) = DialogResult.No Then
                        e.Cancel = True
                        _CleanUp()
                        Exit Sub
                    End If
                End If


                loClone = R_Common.R_Utility.Clone(e.Rows(0).DataBoundItem) 'refresh
                RaiseEvent R_BeforeDelete(loClone, _lAllowBeforeDelete)
                If Not _lAllowBeforeDelete Then
                    e.Cancel = True
                    _CleanUp()
                    Exit Sub
                End If

                If R_GridType = R_eGridType.Original Then

                    If R_GridType <> R_eGridType.BatchUpdating Then
                        If _ConductorGrid IsNot Nothing Then
                            Dim loForm As R_FormBase
                            loForm = Me._oForm
                            ' The lock target is the row for a header grid and the header's
                            ' current record for a detail grid.
                            If Not loForm.R_FindWithLock Then 'Not in find mode, Lock The Data
                                Try
                                    Dim llIsLock As Boolean = False
                                    Dim loRecord As Object = Nothing
                                    If _ConductorGrid.R_IsHeader Then
                                        loRecord = R_Common.R_Utility.Clone(e.Rows(0).DataBoundItem)
                                    Else
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                        End If
                                    End If

                                    loForm.R_LockUnlockSub(R_eLockUnlock.Lock, loRecord, llIsLock)
                                    If llIsLock Then
                                        loForm.R_SetAlreadyLocked(True)
                                    Else
                                        loForm.R_SetAlreadyLocked(False)
                                        Throw New Exception(R_ExternalException.R_GetClassError("EFC021", "", "", "").ErrDescp)
                                    End If
                                Catch ex As Exception
                                    ' Rethrows to the outer Catch, which cancels the delete and
                                    ' releases a recorded lock.
                                    Throw ex
                                End Try
                            End If
                            loForm = Nothing
                        End If
                    End If

                    loClone = R_Common.R_Utility.Clone(e.Rows(0).DataBoundItem) 'refresh
                    RaiseEvent R_ServiceDelete(loClone)

                    If R_GridType <> R_eGridType.BatchUpdating Then
                        If _ConductorGrid IsNot Nothing Then
                            Dim loForm As R_FormBase
                            loForm = Me._oForm
                            ' Header grids release the deleted row's lock in both lock modes.
                            ' Detail grids release it only when the form does not lock on row
                            ' entry.
                            If (_ConductorGrid.R_IsHeader = False AndAlso Not loForm.R_FindWithLock) OrElse _ConductorGrid.R_IsHeader = True Then
                                Try
                                    Dim llIsUnlock As Boolean = False
                                    Dim loRecord As Object = Nothing
                                    If _ConductorGrid.R_IsHeader Then
                                        ' The same clone that was sent to the delete service.
                                        loRecord = loClone
                                    Else
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                        End If
                                    End If
                                    loForm.R_SetAlreadyLocked(False)
                                    loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)

                                Catch ex As Exception
                                    loError.Add("01", "GRIDVIEW.UserDeletingRow - " & ex.Message)
                                End Try
                            End If
                            loForm = Nothing
                        End If
                    End If


                End If
            Catch ex As Exception
                e.Cancel = True
                _CleanUp()
                loError.Add(ex)

                If R_GridType = R_eGridType.Original Then
                    Dim loForm As R_FormBase
                    loForm = Me._oForm
                    If loForm.R_AlreadyLocked Then
                        If _ConductorGrid IsNot Nothing Then
                            If _ConductorGrid.R_IsHeader Then
                                If loForm.R_FindWithLock Then
                                    'Do nothing
                                Else
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        loRecord = R_Common.R_Utility.Clone(e.Rows(0).DataBoundItem)
                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("001", "GRIDVIEW.UserDeletingRow - Exception - " & err.Message)
                                    End Try
                                End If
                            Else
                                If _oForm.R_FindWithLock Then
                                    'Do nothing
                                Else ''Nav Master
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                        End If

                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("002", "GRIDVIEW.UserDeletingRow - Exception - " & err.Message)
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        'Do Nothing
                    End If
                    loForm = Nothing
                End If

            End Try
            If loError.Haserror Then
                Me._oForm.R_DisplayException(loError)
            End If
        End If

    End Sub

    ''' <summary>
    ''' After a delete in Original or batch grids, R_AfterDelete is raised and the conductor grid is
    ''' told Delete. When the source is now empty and the new row is current, the current row is
    ''' cleared.
    ''' </summary>
    Private Sub R_RadGridView_UserDeletedRow(sender As Object, e As GridViewRowEventArgs) Handles Me.UserDeletedRow

        Dim loError As New R_Exception

        Try

            If R_GridType = R_eGridType.Original Or R_GridType = R_eGridType.BatchUpdating Then
                RaiseEvent R_AfterDelete()

                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Delete)
                End If

                ' The row element type is compared by name, so only a row drawn as
                ' GridNewRowElement with a source count of 0 qualifies.
                If CurrentRow IsNot Nothing AndAlso CurrentRow.RowElementType.Name = "GridNewRowElement" AndAlso DirectCast(Me.DataSource, BindingSource).Count = 0 Then
                    Me.CurrentRow = Nothing
                End If

            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try
        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Marks that focus left in the middle of an add or edit, so CellValidating cancels one
    ''' validation.
    ''' </summary>
    Protected Sub R_RadGridView_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        If _eGridMode = R_eGridMode.Add OrElse _eGridMode = R_eGridMode.Edit Then
            _lleave = True
        End If
    End Sub

    ''' <summary>
    ''' The same Escape handling as KeyUp, run during preview of the key-down.
    ''' </summary>
    Private Sub R_RadGridView_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

        If _eGridMode = R_eGridMode.Add OrElse _eGridMode = R_eGridMode.Edit Then
            Dim loError As New R_Exception

            If e.KeyCode = Keys.Escape Then
                Dim llKeepEditing As Boolean = False
                Try
                    If _lDisableCancelConfirmation = False Then
                        Dim lcMsg As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "CancelConf", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")
                        Dim lcTitle As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "CancelHeader", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                        If R_RadMessageBox.Show(lcMsg, lcTitle, MessageBoxButtons.YesNo) = DialogResult.No Then
                            llKeepEditing = True
                            ' Exit Try still runs the Finally; llKeepEditing keeps it from
                            ' unlocking and from clearing the active flag.
                            Exit Try
                        End If
                    End If
                    If sender.CurrentRow IsNot Nothing Then
                        sender.CurrentRow.ErrorText = ""
                        If sender.CurrentRow.GetType().Equals(GetType(GridViewNewRowInfo)) Then
                            _eGridMode = R_eGridMode.Normal
                            DirectCast(sender, R_RadGridView).CancelEdit()
                            DirectCast(sender, R_RadGridView).MasterView.TableAddNewRow.CancelAddNewRow()
                        Else
                            _RollBackEdit()
                            DirectCast(DirectCast(sender, R_RadGridView).DataSource, BindingSource).ResetCurrentItem()

                            Dim loClone As Object = R_Common.R_Utility.Clone(CurrentRow.DataBoundItem)
                            RaiseEvent R_SetEditGridColumn(loClone, CurrentRow.Cells, Columns)

                        End If
                        If _ConductorGrid IsNot Nothing Then
                            _ConductorGrid.R_NotifyAll(R_eGridStatus.Cancel)
                        End If
                        _CleanUp()
                    Else
                        If sender.DataSource.Count = 0 Then
                            _eGridMode = R_eGridMode.Normal
                        End If
                    End If
                Catch ex As Exception
                    loError.Add(ex)
                    _CleanUp()
                Finally
                    'Dim baris dibawah ditambahkan supaya _alreadylock tidak nyangkut (extra Unlock)
                    'Karna sudah diunlock pada saat Masuk Methode ini. (udah diexecute saat masuk rowcancel)

                    Dim loForm As R_FormBase = Me._oForm

                    ' The unlock rules are the same as in KeyUp.
                    If loForm.R_AlreadyLocked AndAlso Not llKeepEditing Then
                        If _ConductorGrid IsNot Nothing Then
                            If _ConductorGrid.R_IsHeader Then
                                If loForm.R_FindWithLock Then
                                    'Do nothing
                                ElseIf sender.CurrentRow.GetType.Equals(GetType(GridViewNewRowInfo)) Then
                                    'Do Nothing
                                ElseIf sender.CurrentRow.GetType.Equals(GetType(GridViewDataRowInfo)) Then
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        loRecord = R_Common.R_Utility.Clone(sender.CurrentRow.DataBoundItem)
                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("001", "GRIDVIEW.PreviewKeyDown - " & err.Message)
                                    End Try
                                End If
                            Else
                                If _oForm.R_FindWithLock Then
                                    'Do nothing
                                Else ''Nav Master
                                    Try
                                        Dim llIsUnlock As Boolean = False
                                        Dim loRecord As Object = Nothing
                                        If loForm.R_ConductorHeader.R_GetCurrentData IsNot Nothing Then
                                            loRecord = loForm.R_ConductorHeader.R_CloneCurrentData
                                        End If

                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, loRecord, llIsUnlock)
                                        loForm.R_SetAlreadyLocked(False)
                                    Catch err As Exception
                                        loError.Add("002", "GRIDVIEW.PreviewKeyDown - " & err.Message)
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        'Do Nothing
                    End If
                    loForm = Nothing
                    If Not llKeepEditing Then _SetIsActivePredefined(False)
                End Try
            End If

            If loError.Haserror Then
                Me._oForm.R_DisplayException(loError)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancels exactly one cell validation after focus left during an add or edit, then clears the
    ''' flag.
    ''' </summary>
    Private Sub R_RadGridView_CellValidating(sender As Object, e As CellValidatingEventArgs) Handles Me.CellValidating
        If _lleave Then
            e.Cancel = True
            _lleave = False
        End If
        Dim editor As RadDateTimeEditor = TryCast(Me.ActiveEditor, RadDateTimeEditor)
        'ini digunakan untuk memberikan tag pada sell yg sedang di edit bahwa cell akan di clear
        'implementasi clear cell dilakukan di CellEndEdit 
        If editor IsNot Nothing Then
            Dim editorElement = TryCast(editor.EditorElement, RadDateTimeEditorElement)
            If String.IsNullOrWhiteSpace(CType(editorElement.TextBoxElement.TextBoxItem.TextBoxControl, System.Windows.Forms.TextBox).Text) Then

                e.Row.Cells(e.Column.Name).Tag = "Clear"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only in Add mode, so the Dirty mark exists only for new rows.
    ''' </summary>
    Private Sub R_RadGridView_CellValueChanged(sender As Object, e As GridViewCellEventArgs) Handles Me.CellValueChanged
        Dim loError As New R_Exception

        Try
            If R_GridMode = R_eGridMode.Add Then
                ' A browse cell with no value is ignored, and the row is not marked Dirty.
                Dim cell As GridBrowseCellElement = TryCast(sender, GridBrowseCellElement)
                If cell IsNot Nothing Then
                    If cell.Value Is Nothing Then
                        Exit Sub

                    End If
                End If

                'validate charset
                If TypeOf e.Column Is R_GridViewTextBoxColumn Then
                    ' Non-ASCII text in a single-byte column shows a message, but the value is
                    ' kept.
                    If DirectCast(e.Column, R_GridViewTextBoxColumn).R_IsSingleByte Then
                        If Not R_Utility.R_IsAscii(sender.Value.ToString) Then
                            R_RadMessageBox.Show(R_ExternalException.R_GetClassError("EFC047", "", "", "").ErrDescp)
                        End If
                    End If
                End If

                'ditambahkan untuk menandakan bahwa data di row tersebut sudah di isi
                e.Row.Tag = "Dirty"
            End If

        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    Private Sub R_RadGridView_ContextMenuOpening(sender As Object, e As ContextMenuOpeningEventArgs) Handles Me.ContextMenuOpening
        Dim loError As New R_Exception

        ' Hides default menu items by their captions, compared case-insensitively under Option
        ' Compare Text.
        Try
            'untuk di non aktifkan clear value di grid list
            Dim gridMenuItem1 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Clear Value").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuItem1 Is Nothing) Then
                gridMenuItem1.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            Dim gridMenuItem2 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Column Chooser").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuItem2 Is Nothing) Then
                gridMenuItem2.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            Dim gridMenuItem3 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Hide Column").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuItem3 Is Nothing) Then
                gridMenuItem3.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            Dim gridMenuItem4 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Conditional Formatting").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuItem4 Is Nothing) Then
                gridMenuItem4.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            Dim gridMenuItem5 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Pinned state").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuItem5 Is Nothing) Then
                gridMenuItem5.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            Dim gridMenuItem6 As RadMenuItem = e.ContextMenu.Items.
                Where(Function(x) x.Text = "Delete Row").
                Select(Function(x) x).
                FirstOrDefault()

            ' And evaluates both sides. Delete Row is hidden only in Edit mode, where
            ' UserDeletingRow refuses deletes anyway.
            If (Not gridMenuItem6 Is Nothing) And R_GridMode = R_eGridMode.Edit Then
                gridMenuItem6.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If

            ' FirstOrDefault means only the first separator is hidden.
            Dim gridMenuSeperator As Telerik.WinControls.RadItem = e.ContextMenu.Items.
                Where(Function(x) x.GetType.Name = "RadMenuSeparatorItem").
                Select(Function(x) x).
                FirstOrDefault()

            If (Not gridMenuSeperator Is Nothing) Then
                gridMenuSeperator.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            End If


        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub

    ''' <summary>
    ''' Before an Original grid leaves a data row, the mode is ended. For a header grid on a form
    ''' that locks on row entry, the lock taken when the row became current is released. A failure
    ''' cancels the row change.
    ''' </summary>
    Private Sub R_RadGridView_CurrentRowChanging(sender As Object, e As CurrentRowChangingEventArgs) Handles Me.CurrentRowChanging
        If e.CurrentRow IsNot Nothing AndAlso Not Me.DesignMode AndAlso R_GridMode <> R_eGridMode.None Then
            Dim loError As New R_Exception

            Try
                If R_GridType = R_eGridType.Original Then
                    _eGridMode = R_eGridMode.Normal

                    If DirectCast(e.CurrentRow, GridViewRowInfo).GetType.Equals(GetType(GridViewDataRowInfo)) Then
                        Try
                            If _ConductorGrid IsNot Nothing Then
                                Dim loForm As R_FormBase
                                loForm = Me._oForm
                                If _ConductorGrid.R_IsHeader Then
                                    If loForm.R_FindWithLock Then
                                        Dim llResult As Boolean = False
                                        ' AlreadyLocked is cleared before the unlock, so it stays
                                        ' cleared even if the unlock throws.
                                        loForm.R_SetAlreadyLocked(False)
                                        loForm.R_LockUnlockSub(R_eLockUnlock.Unlock, R_Common.R_Utility.Clone(e.CurrentRow.DataBoundItem), llResult)

                                    End If
                                End If
                                loForm = Nothing
                            End If
                        Catch ex As Exception
                            Throw New Exception("GRIDVIEW.CurrentRowChanging - " & ex.Message)
                        End Try
                    End If
                End If

            Catch ex As Exception
                loError.Add(ex)
            End Try

            If loError.Haserror Then
                e.Cancel = True
                Me._oForm.R_DisplayException(loError)
            End If

        End If
    End Sub

    ''' <summary>
    ''' In Edit mode of an Original grid, Up and Down end the cell edit. At the first or last row,
    ''' the row validation events are raised directly, and RowValidated runs only if RowValidating
    ''' did not cancel. Elsewhere text editors move to the neighbouring row.
    ''' </summary>
    Private Sub tbElement_KeyDown(sender As Object, e As KeyEventArgs)
        Dim loError As New R_Exception

        Try
            If R_GridMode = R_eGridMode.Edit And R_GridType = R_eGridType.Original Then
                If e.KeyCode = Keys.Down Then
                    EndEdit()
                    ' And evaluates both tests, so CurrentRow must not be Nothing after EndEdit.
                    If GridNavigator.IsLastRow(CurrentRow) And CurrentRow.GetType().Equals(GetType(GridViewDataRowInfo)) Then

                        Dim args2 As RowValidatingEventArgs = New RowValidatingEventArgs(CurrentRow)
                        Dim argsComplete As RowValidatedEventArgs = New RowValidatedEventArgs(CurrentRow)

                        MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatingEventArgs)(EventDispatcher.RowValidating, Me, args2)

                        If args2.Cancel = False Then
                            MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatedEventArgs)(EventDispatcher.RowValidated, Me, argsComplete)
                            CurrentRow.InvalidateRow()
                        End If
                    Else
                        If TypeOf sender Is RadTextBoxEditorElement Then
                            ' Only text editors change the row; date editors end the edit and stay
                            ' on the row.
                            CurrentRow = Rows(CurrentRow.Index + 1)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.Up Then
                    EndEdit()
                    ' Index 0 is the top row, where Up validates in place instead of moving.
                    If CurrentRow.Index = 0 And CurrentRow.GetType().Equals(GetType(GridViewDataRowInfo)) Then

                        Dim args2 As RowValidatingEventArgs = New RowValidatingEventArgs(CurrentRow)
                        Dim argsComplete As RowValidatedEventArgs = New RowValidatedEventArgs(CurrentRow)

                        MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatingEventArgs)(EventDispatcher.RowValidating, Me, args2)

                        If args2.Cancel = False Then
                            MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatedEventArgs)(EventDispatcher.RowValidated, Me, argsComplete)
                            CurrentRow.InvalidateRow()
                        End If
                    Else
                        If TypeOf sender Is RadTextBoxEditorElement Then
                            CurrentRow = Rows(CurrentRow.Index - 1)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If

    End Sub

    Private Sub tbElement_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' sender.parent is used late-bound and cast to a data cell. Columns that are not
        ' R_GridViewTextBoxColumn are not filtered.
        Dim lComCol As R_GridViewTextBoxColumn = TryCast(CType(sender.parent, GridDataCellElement).ColumnInfo, R_GridViewTextBoxColumn)
        If Not lComCol Is Nothing Then
            If Not lComCol.R_AllowSingleQuote Then
                If e.KeyChar = "'" Then
                    e.Handled = True
                End If
            End If

        End If
    End Sub

    Private Sub R_RadGridView_CellEndEdit(sender As Object, e As GridViewCellEventArgs) Handles Me.CellEndEdit
        ' The tag test is case-insensitive under Option Compare Text, and a cell with no tag does
        ' not match.
        If e.Row.Cells(e.Column.Name).Tag = "Clear" Then
            e.Row.Cells(e.Column.Name).Value = Nothing
            e.Row.Cells(e.Column.Name).Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An out-of-range error on the new row is suppressed and turned into a commit: the edit ends
    ''' and row validation is raised directly. Other errors keep the grid's default handling.
    ''' </summary>
    Private Sub R_RadGridView_DataError(sender As Object, e As GridViewDataErrorEventArgs) Handles Me.DataError
        If TypeOf e.Exception Is System.ArgumentOutOfRangeException Then
            If TypeOf CurrentRow Is GridViewNewRowInfo Then
                e.ThrowException = False

                Dim args2 As RowValidatingEventArgs = New RowValidatingEventArgs(CurrentRow)
                Dim argsComplete As RowValidatedEventArgs = New RowValidatedEventArgs(CurrentRow)

                EndEdit()

                MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatingEventArgs)(EventDispatcher.RowValidating, Me, args2)

                If args2.Cancel = False Then
                    MasterTemplate.EventDispatcher.RaiseEvent(Of RowValidatedEventArgs)(EventDispatcher.RowValidated, Me, argsComplete)
                    CurrentRow.InvalidateRow()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised as the editor value changes. Handlers get a clone of the current item, or Nothing
    ''' when the row has no bound item, such as the new row.
    ''' </summary>
    Private Sub R_RadGridView_ValueChanged(sender As Object, e As EventArgs) Handles Me.ValueChanged
        Dim oPrevious As Object = Nothing
        Dim loError As New R_Exception
        Try
            If CurrentRow IsNot Nothing AndAlso Not Me.DesignMode AndAlso R_GridMode <> R_eGridMode.None Then
                If R_GridType <> R_eGridType.Navigator Then

                    If Not CurrentRow.DataBoundItem Is Nothing Then
                        oPrevious = R_Common.R_Utility.Clone(CurrentRow.DataBoundItem)
                    End If

                    RaiseEvent R_SetGridColumn(oPrevious, CurrentRow.Cells, Columns)
                End If
            End If
        Catch ex As Exception
            loError.Add(ex)
        End Try
        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub
#End Region

#Region "Constructor and function"

    ''' <summary>
    ''' The license check and defaults run in a guarded block, so a failure shows a message box but
    ''' construction continues. CellEditorInitialized is attached by hand here instead of with
    ''' Handles.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Try
            ' LicenseManager.Validate throws when the license provider refuses this type, which
            ' lands in the Catch below.
            loLicense = DirectCast(LicenseManager.Validate(GetType(R_RadGridView), Me), R_License)

            Me.EnableAlternatingRowColor = True
            Me.R_EnableFiltering = True
            Me.ShowGroupedColumns = True
            Me.R_AutoSizeColumnsMode = Telerik.WinControls.UI.GridViewAutoSizeColumnsMode.Fill
            Me.R_EnableGrouping = False
            Me.R_FilteringMode = R_eGridFilter.Excel
            DirectCast(Me.MasterTemplate, GridViewTemplate).ShowHeaderCellButtons = True
            DirectCast(Me.MasterTemplate, GridViewTemplate).ShowFilteringRow = False
            Me.EnableFastScrolling = True


        Catch ex As Exception
            MsgBox("R_RadGridView - New " & ex.Message)
        End Try
        AddHandler Me.CellEditorInitialized, AddressOf R_RadGridView_CellEditorInitialized
    End Sub

    Public Overrides Sub EndInit()

        ' Navigator grids are made read-only before the designer values are captured, so all their
        ' originals are False.
        If Me._eGridType = R_eGridType.Navigator Then
            Me.AllowAddNewRow = False
            Me.AllowDeleteRow = False
            Me.AllowEditRow = False
        End If

        ' Captured before MyBase.EndInit; every later permission round starts again from these
        ' values.
        _lOriginalAllowGridAdd = Me.AllowAddNewRow
        _lOriginalAllowGridEdit = Me.AllowEditRow
        _lOriginalAllowGridDelete = Me.AllowDeleteRow

        MyBase.EndInit()

        Dim loError As New R_Exception
        Try
            'Gue ubah Nilai property supaya Tidak PresetUp Popup menu default Grid
            Me.GridBehavior = New R_BaseGridBehavior

            ' The behaviours for new rows and data rows are replaced with the framework's own.
            CType(GridBehavior, R_BaseGridBehavior).UnregisterBehavior(GetType(GridViewNewRowInfo))
            CType(GridBehavior, R_BaseGridBehavior).RegisterBehavior(GetType(GridViewNewRowInfo), New R_GridNewRowBehavior)

            CType(GridBehavior, R_BaseGridBehavior).UnregisterBehavior(GetType(GridViewDataRowInfo))
            CType(GridBehavior, R_BaseGridBehavior).RegisterBehavior(GetType(GridViewDataRowInfo), New R_GridDataRowBehavior)


            ' The grid must already be on an R_FormBase here, because _oForm is taken from
            ' FindForm and every error display goes through it.
            Me._oForm = Me.FindForm
            If Not Me.DesignMode Then
                ' CurrentProvider is a single global setting, so this applies the localization to
                ' every RadGridView in the process.
                Telerik.WinControls.Localization.LocalizationProvider(Of Telerik.WinControls.UI.Localization.RadGridLocalizationProvider).CurrentProvider = New R_RadGridViewLocalization()
                Me.TableElement.UpdateView()

                ' Leaving None here is what lets CurrentRowChanged, DataBindingComplete and
                ' ValueChanged start working.
                _eGridMode = R_eGridMode.Normal

                _lAllowGridAdd = _lOriginalAllowGridAdd
                _lAllowGridEdit = _lOriginalAllowGridEdit
                _lAllowGridDelete = _lOriginalAllowGridDelete

                Me._SetTextLanguageBaseGrid(Me)

                Me.BeginEditMode = Telerik.WinControls.RadGridViewBeginEditMode.BeginEditOnKeystrokeOrF2
                Me.EnterKeyMode = RadGridViewEnterKeyMode.EnterMovesToNextRow
                Me.NewRowEnterKeyMode = RadGridViewNewRowEnterKeyMode.EnterMovesToLastAddedRow

                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Init)
                End If

                ' The grid starts with no open editor and no pending new row.
                CancelEdit()
                MasterView.TableAddNewRow.CancelAddNewRow()

            End If
        Catch ex As Exception
            loError.Add(ex)
        End Try

        If loError.Haserror Then
            Me._oForm.R_DisplayException(loError)
        End If
    End Sub
#End Region

End Class
