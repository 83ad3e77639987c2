' Wraps a Telerik RadGridView so a conductor can drive it: either a plain conductor or a grid
' conductor is attached, and the R_Enable* setters register the grid with whichever one is active.
' ADD and EDIT cannot be combined with OTHER, and every R_Enable* setter needs a conductor
' assigned first. Otherwise it only shows a warning. Beginning a cell edit and pressing Escape
' move the grid between Add, Edit and Normal and broadcast each change through the grid conductor.
' EndInit records the designer's Allow* settings and, at run time, resets the grid and announces
' Init. Concrete subclasses supply refresh and batch save, and assembly code raises the service
' events through the _Raise* helpers.
Option Compare Text

Imports System.ComponentModel
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadGridView))>
Public MustInherit Class R_RadGridViewBase
    Inherits RadGridView
    Implements R_IFontType
    Implements R_IEnableConductor

#Region "R_GRID VIEW"


#Region "Base Variable Grid"
    ''' <summary>
    ''' Each concrete grid supplies its own reload logic, and nothing in this class calls it.
    ''' </summary>
    Public MustOverride Sub R_RefreshGrid(ByVal poParameter As Object)
    ''' <summary>
    ''' Abstract, and reachable from inside the assembly as well as from subclasses because it is
    ''' Protected Friend.
    ''' </summary>
    Protected Friend MustOverride Sub R_SaveBatchClick()
    ''' <summary>
    ''' When both conductor fields are set, the R_Enable* setters treat _Conductor as the active
    ''' one.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Backing flags for the R_Enable* properties. Each changes only through its setter and only
    ''' while a conductor is present.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.Reguler

    Friend _lAccessAllowAddNewRow As Boolean = False
    Friend _lAccessAllowEditRow As Boolean = False
    Friend _lAccessAllowDeleteRow As Boolean = False
    ''' <summary>
    ''' Snapshot of the designer's Allow* values, taken in EndInit right after the base
    ''' initialisation has applied them.
    ''' </summary>
    Friend _lOriginalAllowGridAdd As Boolean = False
    Friend _lOriginalAllowGridEdit As Boolean = False
    Friend _lOriginalAllowGridDelete As Boolean = False

    ''' <summary>
    ''' Stays None until EndInit moves it to Normal at run time. CellBeginEdit then sets Add or
    ''' Edit, and Escape returns it to Normal.
    ''' </summary>
    Private _eGridMode As R_eGridMode = R_eGridMode.None

    ''' <summary>
    ''' The result is ByRef so a handler can hand back the list it loaded. The event is raised only
    ''' through _RaiseServiceGetListRecord.
    ''' </summary>
    Public Event R_ServiceGetListRecord(ByVal poEntity As Object, ByRef poListEntityResult As Object)
    Public Event R_AfterSaveBatch(ByVal poEntity As Object, ByVal poGridRowCollection As GridViewRowCollection)
    Public Event R_ServiceSaveBatch(ByVal poEntityCollection As Object)
#End Region


#Region "Properties"
    <System.ComponentModel.Category("Sollania Conductor Source")>
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Set(value As R_Conductor)
            ' A plain conductor is taken only when no grid conductor is set. With only a grid
            ' conductor present the value is ignored, with a warning when one was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            ElseIf value IsNot Nothing Then
                MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", vbOKOnly + vbExclamation, "Warning")
            End If
        End Set
        Get
            Return _Conductor

        End Get
    End Property
    <System.ComponentModel.Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Set(value As R_ConductorGrid)
            ' Nothing is ignored, so this setter cannot clear a grid conductor that is already
            ' assigned.
            If value IsNot Nothing Then
                ' A conductor that is still free is bound to this grid. One already bound to this
                ' same grid is left alone without a message, so assigning it again does no harm.
                If value.R_Grid Is Nothing Then
                    _ConductorGrid = value
                    If _ConductorGrid IsNot Nothing Then
                        ' Hands this grid to the conductor.
                        _ConductorGrid.CollectGridViewBase(Me)
                    End If

                Else
                    If value.R_Grid IsNot Me Then
                        MsgBox("1 Conductor grid can only have 1 grid")
                    End If
                End If
            End If
        End Set
        Get
            Return _ConductorGrid
        End Get
    End Property
    <DefaultValue(False), System.ComponentModel.Category("Sollania_Enable")>
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            ' Typed as Object, so CollectADD and the other Collect* calls are late-bound and
            ' resolve at run time on whichever conductor type is active.
            Dim activeConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    activeConductor = _Conductor
                Else
                    activeConductor = _ConductorGrid
                End If
                If activeConductor IsNot Nothing Then

                    ' With OTHER already True, any assignment is rejected, including False.
                    ' Example: OTHER=True and then ADD=True shows the warning and leaves _ADD at
                    ' False.
                    If R_EnableOTHER = False Then
                        _ADD = value
                        ' Only True registers with the conductor. Setting False just clears the
                        ' local flag and makes no conductor call.
                        If _ADD Then

                            activeConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", vbOKOnly + vbExclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", vbOKOnly + vbExclamation, "Warning")
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim activeConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    activeConductor = _Conductor
                Else
                    activeConductor = _ConductorGrid
                End If
                If activeConductor IsNot Nothing Then

                    ' Same exclusivity rule as ADD: an OTHER flag that is already set blocks every
                    ' assignment.
                    If R_EnableOTHER = False Then
                        _EDIT = value
                        If _EDIT Then

                            activeConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", vbOKOnly + vbExclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", vbOKOnly + vbExclamation, "Warning")
            End If
        End Set
    End Property
    <DefaultValue(False), System.ComponentModel.Category("Sollania_Enable")>
    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim activeConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    activeConductor = _Conductor
                Else
                    activeConductor = _ConductorGrid
                End If
                If activeConductor IsNot Nothing Then

                    ' Both getters are evaluated, since And does not short-circuit. Example:
                    ' ADD=True and EDIT=False makes the condition False, so OTHER stays unchanged.
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER Then

                            activeConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", vbOKOnly + vbExclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", vbOKOnly + vbExclamation, "Warning")
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim activeConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    activeConductor = _Conductor
                Else
                    activeConductor = _ConductorGrid
                End If
                If activeConductor IsNot Nothing Then

                    ' HASDATA has no exclusivity rule and can be combined with any other flag.
                    _HASDATA = value
                    If _HASDATA Then

                        activeConductor.CollectHASDATA(Me)
                    End If

                End If
            Else
                MsgBox("Conductor Cannot Empty", vbOKOnly + vbExclamation, "Warning")
            End If
        End Set
    End Property
    <Description("Font type that will be used in current control."), DefaultValue(0), System.ComponentModel.Category("Sollania Font Type")>
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' Applies the new font type at once through the shared helper, passing this grid as
            ' both arguments.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    ''' <summary>
    ''' Always reports RadGridView's full name, so theme lookup treats every subclass as a plain
    ''' RadGridView. Assigned values are discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadGridView).FullName
        End Get
        Set(value As String)
            Return
        End Set
    End Property
    ''' <summary>
    ''' to get or set the EnableFiltering
    ''' </summary>
    ''' <value>boolean value True or False</value>
    ''' <returns>Boolean value True or False</returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)>
    Public Overloads Property EnableFiltering As Boolean
        Get
            Return MyBase.EnableFiltering
        End Get
        Set(value As Boolean)
            MyBase.EnableFiltering = value
        End Set
    End Property

    ''' <summary>
    ''' to get or set the EnableFiltering
    ''' </summary>
    ''' <value>boolean value True or False</value>
    ''' <returns>Boolean value True or False</returns>
    ''' <remarks></remarks>
    <DefaultValue(True), Description("Override property from original EnableFiltering property."), Browsable(True)>
    Public Shadows Property R_EnableFiltering As Boolean
        Get
            ' Routes through the hidden EnableFiltering wrapper to the base property, so both
            ' names share one value. DefaultValue(True) matches what the constructor sets, so the
            ' designer only serialises a change.
            Return EnableFiltering
        End Get
        Set(value As Boolean)
            EnableFiltering = value
        End Set
    End Property

    Protected Friend ReadOnly Property _FormOwner As R_FormBase
        Get
            ' DirectCast throws if the hosting form is not an R_FormBase, and gives Nothing when
            ' the grid is not on a form.
            Return DirectCast(FindForm(), R_FormBase)
        End Get
    End Property


    ''' <summary>
    ''' to get or set the AutoSizeColumnsMode
    ''' </summary>
    ''' <value>column auto size mode</value>
    ''' <returns>column auto size mode</returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)>
    Public Overloads Property AutoSizeColumnsMode As GridViewAutoSizeColumnsMode
        Get
            Return MyBase.AutoSizeColumnsMode
        End Get
        Set(value As GridViewAutoSizeColumnsMode)
            MyBase.AutoSizeColumnsMode = value
        End Set
    End Property

    ''' <summary>
    ''' to get or set the AutoSizeColumnsMode
    ''' </summary>
    ''' <value>column auto size mode</value>
    ''' <returns>column auto size mode</returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(GridViewAutoSizeColumnsMode), "Fill")>
    Public Shadows Property R_AutoSizeColumnsMode As GridViewAutoSizeColumnsMode
        Get
            ' Reads and writes the base property directly. The Fill default matches the
            ' constructor, so Fill is not written into designer code.
            Return MyBase.AutoSizeColumnsMode
        End Get
        Set(value As GridViewAutoSizeColumnsMode)
            MyBase.AutoSizeColumnsMode = value
        End Set
    End Property

    Public ReadOnly Property R_GridMode() As R_eGridMode
        Get
            Return _eGridMode
        End Get
    End Property

#End Region


#Region "Event"
    ''' <summary>
    ''' Compares exact row types instead of using TypeOf, so a subclass of either row type matches
    ''' neither branch and leaves the mode unchanged.
    ''' </summary>
    Private Sub R_RadGridViewBase_CellBeginEdit(sender As Object, e As GridViewCellCancelEventArgs) Handles MyBase.CellBeginEdit
        'Add dan pindah Row
        If Not DesignMode Then

            If e.Row.[GetType]().Equals(GetType(GridViewNewRowInfo)) Then
                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Add)
                End If
                ' The mode changes even when no grid conductor is attached; only the broadcast
                ' depends on one.
                _eGridMode = R_eGridMode.Add
            ElseIf e.Row.[GetType]().Equals(GetType(GridViewDataRowInfo)) Then
                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Edit)
                End If
                _eGridMode = R_eGridMode.Edit
            End If
        End If

    End Sub

    Private Sub R_RadGridViewBase_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Escape is acted on only during an add or edit. In Normal or None the key passes through
        ' untouched.
        If _eGridMode = R_eGridMode.Add Or _eGridMode = R_eGridMode.Edit Then
            If e.KeyCode = Keys.Escape Then
                If _ConductorGrid IsNot Nothing Then
                    ' Cancel is broadcast before Normal, so listeners see the cancellation and
                    ' then the return to the idle state.
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Cancel)
                End If
                If _ConductorGrid IsNot Nothing Then
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
                End If
                _eGridMode = R_eGridMode.Normal
                ' Both steps are needed: CancelEdit drops the open cell editor, and
                ' CancelAddNewRow discards a partially entered new row.
                CancelEdit()
                MasterView.TableAddNewRow.CancelAddNewRow()
            End If
        End If
    End Sub


    ''' <summary>
    ''' The ByRef argument passes straight into RaiseEvent, so whatever the handler assigns reaches
    ''' the caller.
    ''' </summary>
    Protected Friend Sub _RaiseServiceGetListRecord(ByVal poEntity As Object, ByRef poListEntityResult As Object)
        RaiseEvent R_ServiceGetListRecord(poEntity, poListEntityResult)
    End Sub

    Protected Friend Sub _RaiseServiceSaveBatch(ByVal poEntityCollection As Object)
        RaiseEvent R_ServiceSaveBatch(poEntityCollection)
    End Sub

    Protected Friend Sub _RaiseAfterSaveBatch(ByVal poEntity As Object, ByVal poGridRowCollection As GridViewRowCollection)
        RaiseEvent R_AfterSaveBatch(poEntity, poGridRowCollection)
    End Sub

#End Region

#End Region

#Region "RadGrid Constructor Setting"


    'Tambahan
    Public Sub New()
        InitializeComponent()

        ' Filtering is switched on but the filter row is hidden. The header cell buttons turned on
        ' in EndInit are left as the way to filter.
        R_EnableFiltering = True
        ShowFilteringRow = False
        R_AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill
        EnableAlternatingRowColor = True
    End Sub


    Public Overrides Sub EndInit()
        MyBase.EndInit()
        ' Errors during initialisation are collected here instead of being thrown, and are shown
        ' afterwards through the owning form.
        Dim loEx As New R_Common.R_Exception()
        Try
            ' Taken after MyBase.EndInit, so these are the values the designer applied rather than
            ' the control's defaults.
            _lOriginalAllowGridAdd = AllowAddNewRow
            _lOriginalAllowGridEdit = AllowEditRow
            _lOriginalAllowGridDelete = AllowDeleteRow

            If Not Me.DesignMode Then
                Me.MasterTemplate.ShowHeaderCellButtons = True
                Me.MasterTemplate.ShowFilteringRow = False
                ' CurrentProvider is shared across the process, so this replaces the localisation
                ' for every RadGridView, and each grid's EndInit installs a fresh instance.
                Telerik.WinControls.Localization.LocalizationProvider(Of Telerik.WinControls.UI.Localization.RadGridLocalizationProvider).CurrentProvider = New R_RadGridViewLocalization
                Me.TableElement.UpdateView()
                _eGridMode = R_eGridMode.Normal
                If _ConductorGrid IsNot Nothing Then
                    ' Init is broadcast only when a grid conductor is attached. A plain conductor
                    ' receives no notification here.
                    _ConductorGrid.R_NotifyAll(R_eGridStatus.Init)
                End If

                ' Discards any cell edit or pending new row left over from initialisation, so the
                ' grid really starts in Normal.
                CancelEdit()
                MasterView.TableAddNewRow.CancelAddNewRow()

            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            ' Reported through _FormOwner, which is outside the Try, so this path needs the grid
            ' to be hosted on an R_FormBase.
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

#End Region



End Class
