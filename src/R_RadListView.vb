' Extends the Telerik RadListView so that it can be bound to either an R_Conductor or an
' R_ConductorGrid, but not both, and so that it registers itself with that object through its
' Enable properties. It also moves items by drag and drop to other R_RadListView controls or to an
' attached R_RadGridView. At runtime, EndInit hooks the drag-drop service. PreviewDragOver decides
' whether a drop is allowed and lets handlers veto it through R_CanDrop. PreviewDragDrop raises a
' cancellable R_MoveItem, edits the bound data source lists, and then raises R_AfterMoveItem.
' Errors are collected in an R_Exception and shown by the hosting form.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Reflection
Imports R_Common
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadListView))> _
Partial Public Class R_RadListView
    Inherits RadListView

    ''' <summary>
    ''' Holds the conductor used by the Enable setters; when both fields are somehow set, those
    ''' setters prefer this one over _ConductorGrid.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so InitializeComponent has completed before
        ' the control joins the container.
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#Region "Grid Properties"

    <Category("Sollania Conductor Source")> _
     Public Property R_ConductorSource() As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(ByVal loValue As R_Conductor)
            ' A conductor is kept only while no conductor grid is set. Otherwise the value is
            ' dropped, and the warning shows when a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = loValue
            Else
                If loValue IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal loValue As R_ConductorGrid)
            ' Mirrors the R_ConductorSource rule: a conductor grid is kept only while no conductor
            ' is set, and a Nothing value is silently ignored in that case.
            If _Conductor Is Nothing Then
                _ConductorGrid = loValue
            Else
                If loValue IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

#End Region

#Region "Grid Enable"

#Region "Enable ADD"

    Private _ADD As Boolean = False
    ''' <summary>
    ''' For Enable Add
    ''' </summary>
    <DefaultValue(False), _
    Category("Sollania_Enable")> _
    Public Property R_EnableADD As Boolean
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            ' Typed as Object so that CollectADD is resolved by late binding at runtime; either
            ' R_Conductor or R_ConductorGrid works, provided it exposes that member.
            Dim PropertyInfo As Object = Nothing

            ' The conductor is set up first, so every Enable property must be assigned after
            ' R_ConductorSource or R_ConductorGridSource; otherwise any value, even False, is
            ' rejected with a warning and the field keeps its old value.
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    PropertyInfo = _Conductor
                Else
                    PropertyInfo = _ConductorGrid
                End If


                If PropertyInfo IsNot Nothing Then
                    ' ADD and OTHER are mutually exclusive. While OTHER is True, every assignment
                    ' is refused, including False, so _ADD stays unchanged. For example, with
                    ' OTHER True, setting ADD to False still shows the warning.
                    If Not R_EnableOTHER Then
                        _ADD = value

                        ' Only True registers the control with the conductor, and each True
                        ' assignment calls CollectADD again; False just clears the flag and tells
                        ' the conductor nothing.
                        If _ADD = True Then
                            PropertyInfo.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property

#End Region
#Region "Enable EDIT"

    Private _EDIT As Boolean = False
    ''' <summary>
    ''' For enable edit
    ''' </summary>
    <DefaultValue(False), _
    Category("Sollania_Enable")> _
    Public Property R_EnableEDIT As Boolean
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim PropertyInfo As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    PropertyInfo = _Conductor
                Else
                    PropertyInfo = _ConductorGrid
                End If


                If PropertyInfo IsNot Nothing Then
                    ' EDIT follows the same exclusivity with OTHER as ADD does; a refused
                    ' assignment leaves _EDIT untouched.
                    If Not R_EnableOTHER Then
                        _EDIT = value

                        ' Registration happens only on True, and it repeats on every True
                        ' assignment, the same as for ADD.
                        If _EDIT = True Then
                            PropertyInfo.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property
#End Region

#Region "Enable OTHER"

    Private _OTHER As Boolean = False
    ''' <summary>
    ''' For enable other (Display Filter, Display PushPin etc.) , other is DISPLAY
    ''' </summary>
    <DefaultValue(False), _
    Category("Sollania_Enable")> _
    Public Property R_EnableOTHER As Boolean
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim PropertyInfo As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    PropertyInfo = _Conductor
                Else
                    PropertyInfo = _ConductorGrid
                End If


                If PropertyInfo IsNot Nothing Then
                    ' OTHER is refused while either ADD or EDIT is True, so only one side of the
                    ' ADD/EDIT versus OTHER split can be enabled.
                    If Not R_EnableADD And Not R_EnableEDIT Then
                        _OTHER = value

                        If _OTHER = True Then
                            PropertyInfo.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property

#End Region

    Private _HASDATA As Boolean = False
    ''' <summary>
    ''' For Check whether grid has data or not. For conductor ADD EDIT where it is would check master or detail has data
    ''' </summary>
    <DefaultValue(False), _
    Category("Sollania_Enable")> _
    Public Property R_EnableHASDATA As Boolean
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim PropertyInfo As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    PropertyInfo = _Conductor
                Else
                    PropertyInfo = _ConductorGrid
                End If


                If PropertyInfo IsNot Nothing Then
                    ' HASDATA has no exclusivity check and can coexist with ADD, EDIT or OTHER; it
                    ' still needs a conductor.
                    _HASDATA = value

                    If _HASDATA = True Then
                        PropertyInfo.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Make Themeable follow rad List Control
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            ' Reports the RadListControl type name so that the theme engine styles this control
            ' like a list control; the setter ignores assignments.
            Return GetType(RadListControl).FullName
        End Get
        Set(ByVal value As String)
            'do nothing otherwise exception
        End Set
    End Property

    Private _RadGridView As R_RadGridView

    ''' <summary>
    ''' untuk attach event.
    ''' </summary>
    <Category("Sollania Library")> _
    Public Property R_RadGridView As R_RadGridView
        Get
            Return _RadGridView
        End Get
        Set(value As R_RadGridView)
            ' Stored only, with no handlers attached here; PreviewDragDrop uses it as the drop
            ' target when items land on a grid table or grid row.
            _RadGridView = value
        End Set
    End Property

#Region "Custom Event"

    ''' <summary>
    ''' Raised during drag-over. plCanDrop arrives holding the built-in decision, and handlers may
    ''' overwrite it. poSelectedItems is a List(Of ListViewDataItem), and the target is Nothing when
    ''' the pointer is over a grid.
    ''' </summary>
    Public Event R_CanDrop(ByVal poSelectedItems As Object, ByVal poTargetControl As Object, ByVal poSourceControl As Object, ByRef plCanDrop As Boolean)

    ''' <summary>
    ''' Raised before any data moves. Setting plCancel to True aborts the move and clears e.Handled,
    ''' so the default drop handling can run instead.
    ''' </summary>
    Public Event R_MoveItem(ByRef poSelectedItems As Object, ByVal poTargetControl As Object, ByVal poSourceControl As Object, ByRef plCancel As Boolean)

    ''' <summary>
    ''' Raised after the data source lists of the source and target have been changed.
    ''' </summary>
    Public Event R_AfterMoveItem(ByVal poTargetControl As Object, ByVal poSourceControl As Object)

#End Region

#Region "Only for design time"

    ''' <summary>
    ''' Handlers are attached only at runtime and only if AllowDragDrop is already True when EndInit
    ''' runs; turning it on later attaches nothing.
    ''' </summary>
    Public Overrides Sub EndInit()
        MyBase.EndInit()

        If Not DesignMode Then
            If Not AllowDragDrop Then
                Exit Sub
            End If
            AddHandler CType(Me.ListViewElement.DragDropService, ListViewDragDropService).PreviewDragOver, AddressOf DragDropService_PreviewDragOver
            AddHandler CType(Me.ListViewElement.DragDropService, ListViewDragDropService).PreviewDragDrop, AddressOf DragDropService_PreviewDragDrop
        End If

    End Sub

#End Region


#Region "Drag drop Event"

    ''' <summary>
    ''' Computes the drop permission from the hit target type and then gives R_CanDrop handlers the
    ''' final say.
    ''' </summary>
    Private Sub DragDropService_PreviewDragOver(ByVal sender As Object, ByVal e As Telerik.WinControls.RadDragOverEventArgs)
        Dim loEx As New R_Exception
        Dim llCanDrop As Boolean = True

        Try
            Dim detailElement As DetailListViewElement = TryCast(e.HitTarget, DetailListViewElement)
            Dim detailCellElement As DetailListViewDataCellElement = TryCast(e.HitTarget, DetailListViewDataCellElement)

            ' The sender is this control's drag-drop service; its owner element's tree leads back
            ' to the list view the drag started from.
            Dim loRadListviewSource As R_RadListView = DirectCast(DirectCast(TryCast(sender, ListViewDragDropService).Owner, RadElement).ElementTree.Control, R_RadListView)
            Dim laSelected As List(Of ListViewDataItem) = loRadListviewSource.SelectedItems.ToList()
            Dim loRadGridViewTarget As R_RadListView = Nothing

            ' Grid table and grid row elements allow a drop, but for them loRadGridViewTarget
            ' stays Nothing, because only detail list view elements resolve a target here.
            e.CanDrop = (TypeOf e.HitTarget Is GridTableElement OrElse TypeOf e.HitTarget Is GridDataRowElement) OrElse TypeOf e.HitTarget Is DetailListViewElement OrElse TypeOf e.HitTarget Is DetailListViewDataCellElement

            If detailElement IsNot Nothing Then
                loRadGridViewTarget = TryCast(detailElement.ViewElement.ElementTree.Control, R_RadListView)

            ElseIf detailCellElement IsNot Nothing Then
                loRadGridViewTarget = TryCast(detailCellElement.RowElement.Data.Owner.ElementTree.Control, R_RadListView)

            End If

            llCanDrop = e.CanDrop

            RaiseEvent R_CanDrop(laSelected, loRadGridViewTarget, loRadListviewSource, llCanDrop)

            ' Copies the handler's decision back, so handlers can both veto and force a drop.
            e.CanDrop = llCanDrop

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            ' Requires the hosting form to be an R_FormBase; the collected exception is shown
            ' there instead of being rethrown.
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Appends each selected bound item to the end of the target's data source and removes it from
    ''' the source's. DataSource is read through late binding and must implement IList.
    ''' </summary>
    Private Sub _MoveItem(poTargetListView As Object, poSourceListView As R_RadListView, poSelected As List(Of ListViewDataItem))
        Dim liCounter As Integer
        Dim laSelectedListViewItem As ListViewDataItem
        Dim poSourceList As IList
        Dim poTargetList As IList

        For liCounter = 0 To poSelected.Count - 1
            laSelectedListViewItem = poSelected(liCounter)

            poTargetList = poTargetListView.DataSource
            poSourceList = poSourceListView.DataSource

            poSourceList.Remove(laSelectedListViewItem.DataBoundItem)
            poTargetList.Add(laSelectedListViewItem.DataBoundItem)
        Next
    End Sub

    ''' <summary>
    ''' Inserts the selected bound items as a block at piInsertIndex, keeping their selection order.
    ''' For example, with one list [A,B,C,D], moving A to index 2 removes A to give [B,C,D], lowers
    ''' the index to 1, and yields [B,A,C,D].
    ''' </summary>
    Private Sub _InsertItem(poTargetListView As Object, poSourceListView As R_RadListView, poSelected As List(Of ListViewDataItem), piInsertIndex As Integer)
        Dim liCounter As Integer
        Dim laSelectedListViewItem As ListViewDataItem
        Dim poSourceList As IList
        Dim poTargetList As IList

        poTargetList = poTargetListView.DataSource
        poSourceList = poSourceListView.DataSource

        ' An index of -1 means that the drop row was not found, so nothing is moved.
        If piInsertIndex > -1 Then
            For liCounter = 0 To poSelected.Count - 1
                laSelectedListViewItem = poSelected(liCounter)
                Dim liOldIndex As Integer = poSourceList.IndexOf(laSelectedListViewItem.DataBoundItem)
                poSourceList.Remove(laSelectedListViewItem.DataBoundItem)
                ' When an item is removed from earlier in the same list, every later position
                ' shifts left by one, so the insert point follows it. Separate lists need no
                ' adjustment.
                If poSourceList Is poTargetList AndAlso liOldIndex > -1 AndAlso liOldIndex < piInsertIndex Then
                    piInsertIndex -= 1
                End If
                poTargetList.Insert(piInsertIndex, laSelectedListViewItem.DataBoundItem)
                ' Advancing after each insert places the next selected item directly behind the
                ' previous one.
                piInsertIndex += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Chooses between dropping on a list view (empty area or a row cell) and dropping on the
    ''' attached grid (table or row). In each case it raises R_MoveItem, moves the data, and raises
    ''' R_AfterMoveItem.
    ''' </summary>
    Private Sub DragDropService_PreviewDragDrop(ByVal sender As Object, ByVal e As Telerik.WinControls.RadDropEventArgs)
        Dim loEx As New R_Exception
        Dim ll_CancelEvent As Boolean
        Dim laSelected As List(Of ListViewDataItem)
        Dim loRadGridViewTarget As R_RadListView
        Dim loRadGridViewSource As R_RadListView
        Dim llBeganUpdate As Boolean = False

        Try
            Dim gridRowElement As GridDataRowElement = TryCast(e.HitTarget, GridDataRowElement)
            Dim gridTableElement As GridTableElement = TryCast(e.HitTarget, GridTableElement)
            Dim detailElement As DetailListViewElement = TryCast(e.HitTarget, DetailListViewElement)
            Dim detailCellElement As DetailListViewDataCellElement = TryCast(e.HitTarget, DetailListViewDataCellElement)


            ' Setting Handled marks the drop as processed here, so the drag-drop service skips its
            ' own default move.
            If detailCellElement IsNot Nothing Or detailElement IsNot Nothing Then
                e.Handled = True

                'Datasource by detail table
                If detailElement IsNot Nothing Then
                    ' A drop on the empty area of a detail view appends the items to the end of
                    ' that view's list.
                    loRadGridViewTarget = TryCast(detailElement.ViewElement.ElementTree.Control, R_RadListView)

                    loRadGridViewSource = DirectCast(DirectCast(TryCast(sender, ListViewDragDropService).Owner, RadElement).ElementTree.Control, R_RadListView)
                    laSelected = loRadGridViewSource.SelectedItems.ToList()

                    ll_CancelEvent = False

                    RaiseEvent R_MoveItem(laSelected, loRadGridViewTarget, loRadGridViewSource, ll_CancelEvent)

                    ' Cancellation hands the drop back to the default handling, and nothing in the
                    ' data is changed.
                    If ll_CancelEvent = True Then
                        e.Handled = False
                        Exit Sub
                    End If

                    _MoveItem(loRadGridViewTarget, loRadGridViewSource, laSelected)

                    RaiseEvent R_AfterMoveItem(loRadGridViewTarget, loRadGridViewSource)

                End If


                'When Drop on cell that has sibelings
                If detailCellElement IsNot Nothing Then

                    loRadGridViewTarget = TryCast(detailCellElement.RowElement.Data.Owner.ElementTree.Control, R_RadListView)
                    loRadGridViewSource = DirectCast(DirectCast(TryCast(sender, ListViewDragDropService).Owner, RadElement).ElementTree.Control, R_RadListView)

                    Dim rowInfo As BaseListViewVisualItem = detailCellElement.RowElement
                    Dim laSelected2 As List(Of ListViewDataItem) = loRadGridViewSource.SelectedItems.ToList()

                    ' Controls are judged the same by reference. A match reorders
                    ' within the source's own list.
                    If loRadGridViewTarget Is loRadGridViewSource Then

                        ' The position in the visual Items collection is used directly as the data
                        ' source index, so the view's item order must match the data source order.
                        Dim rowIndex As Integer = detailCellElement.Row.ListView.Items.IndexOf(rowInfo.Data)
                        Dim ll_OtherEvent As Boolean = False

                        RaiseEvent R_MoveItem(laSelected2, loRadGridViewTarget, loRadGridViewSource, ll_OtherEvent)

                        If ll_OtherEvent = True Then
                            e.Handled = False
                            Exit Sub
                        End If

                        _InsertItem(loRadGridViewSource, loRadGridViewSource, laSelected2, rowIndex)

                        RaiseEvent R_AfterMoveItem(loRadGridViewTarget, loRadGridViewSource)

                    Else
                        Dim rowIndex As Integer = detailCellElement.Row.ListView.Items.IndexOf(rowInfo.Data)
                        Dim ll_OtherEvent As Boolean = False

                        RaiseEvent R_MoveItem(laSelected2, loRadGridViewTarget, loRadGridViewSource, ll_OtherEvent)

                        If ll_OtherEvent = True Then
                            e.Handled = False
                            Exit Sub
                        End If

                        _InsertItem(loRadGridViewTarget, loRadGridViewSource, laSelected2, rowIndex)

                        RaiseEvent R_AfterMoveItem(loRadGridViewTarget, loRadGridViewSource)

                    End If

                End If
            ElseIf gridRowElement IsNot Nothing Or gridTableElement IsNot Nothing Then

                ' With no grid attached, the drop is left as it arrived, with Handled not set.
                If _RadGridView Is Nothing Then 'skip the event when no grid
                    Exit Sub
                Else
                    e.Handled = True
                    ' Updates are suspended while rows change. The flag lets the Finally block
                    ' resume the grid after an exception or a cancelled Exit Sub, both of which
                    ' skip the normal EndUpdate below.
                    _RadGridView.BeginUpdate()
                    llBeganUpdate = True


                    'when gridtable or gridrow element, datasource by Grid property
                    loRadGridViewSource = DirectCast(DirectCast(TryCast(sender, ListViewDragDropService).Owner, RadElement).ElementTree.Control, R_RadListView)
                    Dim laSelected2 As List(Of ListViewDataItem) = loRadGridViewSource.SelectedItems.ToList()

                    ' A drop on the grid's table area appends the items through _MoveItem.
                    If Not gridTableElement Is Nothing Then
                        Dim ll_OtherEvent As Boolean = False

                        RaiseEvent R_MoveItem(laSelected2, _RadGridView, loRadGridViewSource, ll_OtherEvent)

                        If ll_OtherEvent = True Then
                            e.Handled = False
                            Exit Sub
                        End If

                        _MoveItem(_RadGridView, loRadGridViewSource, laSelected2)

                        RaiseEvent R_AfterMoveItem(_RadGridView, loRadGridViewSource)
                    End If

                    If Not gridRowElement Is Nothing Then
                        Dim rowInfo As GridViewRowInfo = DirectCast(gridRowElement, GridRowElement).RowInfo
                        ' The index comes from the grid's Rows collection and is used as the data
                        ' source position. A row that is not found gives -1, and then no events
                        ' are raised and nothing moves.
                        Dim rowIndex As Integer = _RadGridView.Rows.IndexOf(rowInfo)

                        If rowIndex > -1 Then
                            Dim ll_OtherEvent As Boolean = False

                            RaiseEvent R_MoveItem(laSelected2, _RadGridView, loRadGridViewSource, ll_OtherEvent)

                            If ll_OtherEvent = True Then
                                e.Handled = False
                                Exit Sub
                            End If

                            _InsertItem(_RadGridView, loRadGridViewSource, laSelected2, rowIndex)

                            RaiseEvent R_AfterMoveItem(_RadGridView, loRadGridViewSource)
                        End If
                    End If

                    ' On the normal path the update ends here, and the flag is cleared so that
                    ' Finally does not end it a second time.
                    _RadGridView.EndUpdate(True)
                    llBeganUpdate = False
                End If

            Else
                ' Any other hit target is left to the default drag-drop handling.
                e.Handled = False
            End If

        Catch ex As Exception
            loEx.Add(ex)

        Finally
            If llBeganUpdate AndAlso _RadGridView IsNot Nothing Then
                _RadGridView.EndUpdate(True)
            End If
        End Try

        If loEx.Haserror = True Then
            ' On failure, the drop is returned to the default handling before the error is shown
            ' on the form.
            e.Handled = False
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
            Exit Sub
        End If

    End Sub
#End Region

End Class
