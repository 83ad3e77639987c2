' A Telerik grid whose rows can be dragged onto another grid of the same type, working with the
' R_Mover or R_MoverUpDown assigned to it. On a drop, PreviewDragDropService gathers the dragged
' rows and asks the source grid, then the target grid, to approve them through R_Validate.
' _MoveRows then shifts the bound items between the two lists and records each move in the mover's
' add and remove collections. At run time EndInit checks that a mover is set, localizes the
' columns, makes the grid read-only and wires up the drag-drop service. Refresh and batch save go
' through the base class services, and every public entry point shows its exceptions through the
' owning form.
Imports System.ComponentModel
Imports R_Common

<System.Drawing.ToolboxBitmap(GetType(Telerik.WinControls.UI.RadGridView))> _
Partial Public Class R_RadGridViewDragDrop
    Inherits R_RadGridViewBase

    ''' <summary>
    ''' Handler signature for R_MoveValidation. It receives whether the rows are leaving (Remove) or
    ''' entering (Insert) this grid, the rows involved, and a ByRef flag that a handler sets True to
    ''' stop the drop.
    ''' </summary>
    Public Delegate Sub R_MoveValidationEventHandler(ByVal pcAction As R_eMoverStatus, _
                                                     ByVal poListEntity As List(Of Telerik.WinControls.UI.GridViewRowInfo), _
                                                     ByRef plCancel As Boolean)

    ''' <summary>
    ''' _MoveRows checks this field before _MoverUpDown. If both are set, only this mover's
    ''' collections are updated. EndInit at run time requires at least one of the two.
    ''' </summary>
    Public _Mover As R_Mover = Nothing
    ''' <summary>
    ''' Consulted by _MoveRows only when _Mover is Nothing.
    ''' </summary>
    Public _MoverUpDown As R_MoverUpDown = Nothing
    Private _eMoverGridType As R_eMoverGridType = R_eMoverGridType.Whole

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Hidden from the designer's property grid and marked Obsolete, so callers get a compiler
    ''' warning. It only stores and returns _eMoverGridType.
    ''' </summary>
    <Browsable(False),
    Category("Sollania Mover Grid Type"),
    Description("Mover data updating type of current grid"),
    Obsolete("Not used again!"),
    DefaultValue(1)>
    Public Property R_MoverGridType As R_eMoverGridType
        Get
            Return Me._eMoverGridType
        End Get
        Set(ByVal poValue As R_eMoverGridType)
            Me._eMoverGridType = poValue
        End Set
    End Property

    ''' <summary>
    ''' A Nothing entity leaves the grid as it is. Any exception from the reload is collected into
    ''' R_Exception and shown by the owning form instead of being rethrown.
    ''' </summary>
    Public Overrides Sub R_RefreshGrid(poEntity As Object)
        Dim loEx As R_Exception = New R_Exception

        Try
            If poEntity IsNot Nothing Then
                _RefreshGrid(poEntity)
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' PreviewDragDropService calls this on each grid before any row moves. plCancel is reset to
    ''' False first, so with no subscribers the move goes ahead. If a handler throws, the error is
    ''' shown and plCancel keeps the value it had when the exception occurred.
    ''' </summary>
    Public Sub R_Validate(ByVal peAction As R_eMoverStatus, ByVal poListEntity As List(Of Telerik.WinControls.UI.GridViewRowInfo), ByRef plCancel As Boolean)
        Dim loEx As R_Exception = New R_Exception

        Try
            plCancel = False
            'buat proses validasi
            RaiseEvent R_MoveValidation(peAction, poListEntity, plCancel)

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' The base class service fills loListEntityResult through a ByRef argument. DataSource must be
    ''' a BindingSource, or the DirectCast below throws.
    ''' </summary>
    Private Sub _RefreshGrid(ByVal poEntity As Object)
        Dim loListEntityResult As Object = Nothing

        _RaiseServiceGetListRecord(poEntity, loListEntityResult)

        If loListEntityResult Is Nothing Then
            MsgBox("LoListEntityResult is nothing")
        Else
            ' Setting the inner source to Nothing first makes the rebind a change of value, even
            ' when the service returns the same list object.
            DirectCast(Me.DataSource, BindingSource).DataSource = Nothing
            DirectCast(Me.DataSource, BindingSource).DataSource = loListEntityResult
            ' The conductor grid is notified of Normal status only after a successful rebind.
            If _ConductorGrid IsNot Nothing Then
                _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' lnGridface records which side the rows came from. It is 1 when loSourceGrid is the mover's
    ''' R_SourceGrid and 2 when it is its R_TargetGrid. It stays 0 for any other grid, and then the
    ''' items still move between the lists but neither collection changes. Both DataSource values
    ''' must be IList; a BindingSource qualifies. Add appends each item to the end of the target
    ''' list.
    ''' </summary>
    Private Sub _MoveRows(ByVal loTargetGrid As R_RadGridViewDragDrop, _
                          ByVal loSourceGrid As R_RadGridViewDragDrop, _
                          ByVal loSelectedRows As IList(Of Telerik.WinControls.UI.GridViewRowInfo), _
                          ByVal lnIndex As Integer)

        Dim loSourceList As System.Collections.IList
        Dim loTargetList As System.Collections.IList
        Dim lnGridface As Integer = 0


        If _Mover Is Nothing = False Then
            If loSourceGrid Is _Mover.R_SourceGrid Then
                lnGridface = 1
            ElseIf loSourceGrid Is _Mover.R_TargetGrid Then
                lnGridface = 2
            End If
        ElseIf _MoverUpDown Is Nothing = False Then
            If loSourceGrid Is _MoverUpDown.R_SourceGrid Then
                lnGridface = 1
            ElseIf loSourceGrid Is _MoverUpDown.R_TargetGrid Then
                lnGridface = 2
            End If
        End If

        'Suspend layout calculations until EndUpdate is called.
        loSourceGrid.BeginUpdate()
        loTargetGrid.BeginUpdate()

        ' The loop walks the rows backwards. Summary rows have no data item to move, so they are
        ' skipped.
        For i As Integer = loSelectedRows.Count - 1 To 0 Step -1
            Dim row As Telerik.WinControls.UI.GridViewRowInfo = loSelectedRows(i)

            If TypeOf row Is Telerik.WinControls.UI.GridViewSummaryRowInfo Then
                Continue For
            End If

            loTargetList = DirectCast(loTargetGrid.DataSource, System.Collections.IList)
            loSourceList = DirectCast(loSourceGrid.DataSource, System.Collections.IList)

            'Move the data item.
            loSourceList.Remove(row.DataBoundItem)
            loTargetList.Add(row.DataBoundItem)

            If _Mover Is Nothing = False Then   'klo di bikin new mover

                ' Moves cancel out. Dragging item X from the source side adds X to
                ' _oCollectionAdd. Dragging X back (lnGridface 2) finds it in _oCollectionAdd and
                ' removes it, so both collections end as they were before the first drag.
                If lnGridface = 1 Then  'merubah style kancing tergantung ditmpat baru atau lama untuk sourcgrid

                    If _Mover._oCollectionRemove.Contains(row.DataBoundItem) Then
                        _Mover._oCollectionRemove.Remove(row.DataBoundItem)
                    Else
                        _Mover._oCollectionAdd.Add(row.DataBoundItem)
                    End If

                ElseIf lnGridface = 2 Then  'targetgrid

                    If _Mover._oCollectionAdd.Contains(row.DataBoundItem) Then
                        _Mover._oCollectionAdd.Remove(row.DataBoundItem)
                    Else
                        _Mover._oCollectionRemove.Add(row.DataBoundItem)
                    End If

                End If

                ' This is called once per moved row, after that row's collections have changed.
                _Mover.EnableDisableButton()

            ElseIf _MoverUpDown Is Nothing = False Then

                ' Same bookkeeping as for _Mover, applied to _MoverUpDown's collections.
                If lnGridface = 1 Then  'merubah style kancing tergantung ditmpat baru atau lama untuk sourcgrid

                    If _MoverUpDown._oCollectionRemove.Contains(row.DataBoundItem) Then
                        _MoverUpDown._oCollectionRemove.Remove(row.DataBoundItem)
                    Else
                        _MoverUpDown._oCollectionAdd.Add(row.DataBoundItem)
                    End If

                ElseIf lnGridface = 2 Then  'targetgrid

                    If _MoverUpDown._oCollectionAdd.Contains(row.DataBoundItem) Then
                        _MoverUpDown._oCollectionAdd.Remove(row.DataBoundItem)
                    Else
                        _MoverUpDown._oCollectionRemove.Add(row.DataBoundItem)
                    End If

                End If

                _MoverUpDown.EnableDisableButton()

            Else
                ' When neither mover is set, the first non-summary row raises this exception,
                ' after its item has already been moved.
                Throw New ApplicationException("Unhandled Scenario")

            End If

            lnIndex += 1

        Next

        ' EndUpdate(True) ends the update block that BeginUpdate started, once for the whole batch
        ' rather than once per row.
        loSourceGrid.EndUpdate(True)
        loTargetGrid.EndUpdate(True)
    End Sub

    ''' <summary>
    ''' The binding source is read through ITypedList with no list accessors. The function returns
    ''' the component type of the first property descriptor, or Nothing when there are no
    ''' descriptors.
    ''' </summary>
    Private Function _getBindingSourceType(poBindingSource As BindingSource) As Type

        Dim loTypedList As System.ComponentModel.ITypedList = poBindingSource
        Dim loPropertyCollection As System.ComponentModel.PropertyDescriptorCollection = Nothing

        loPropertyCollection = loTypedList.GetItemProperties(Nothing)

        If loPropertyCollection Is Nothing OrElse loPropertyCollection.Count = 0 Then
            Return Nothing
        End If

        Return loPropertyCollection(0).ComponentType.UnderlyingSystemType

    End Function

    Public Event R_MoveValidation As R_MoveValidationEventHandler

    ''' <summary>
    ''' Runs only at run time, after the base EndInit. A missing mover raises an error that the
    ''' owning form displays. A column that does not implement R_IResourceLanguage shows a message
    ''' and leaves EndInit at once, which skips localization, the read-only settings and the
    ''' drag-drop wiring.
    ''' </summary>
    Public Overrides Sub EndInit()
        MyBase.EndInit()
        Dim loProperty As System.Type

        If Me.DesignMode = False Then   'karena dientryconut keluar abu-abu
            Dim loEx As New R_Exception
            Dim loStyleColumn As Telerik.WinControls.UI.GridViewDataColumn

            Try
                If _Mover Is Nothing And _MoverUpDown Is Nothing Then
                    Throw New Exception("DEVELOPER ERROR - Please add R_Mover or R_MoverUpDown to Form")
                End If

                If Me.DesignMode = False Then   'karena dientryconut keluar abu-abu
                    For Each loStyleColumn In Columns
                        loProperty = loStyleColumn.GetType()
                        If loProperty.GetInterface("R_IResourceLanguage", True) IsNot Nothing Then

                            'localize dengan menggunakan key default jika on runtime
                            If System.String.IsNullOrEmpty(loStyleColumn.HeaderText) = False Then
                                ' CObj uses late binding to reach R_ResourceId. A column with
                                ' header "Name" and no resource ID gets the ID "Name".
                                With CObj(loStyleColumn)
                                    If String.IsNullOrEmpty(.R_ResourceId) = True Then
                                        .R_ResourceId = .HeaderText
                                    End If
                                End With
                            End If

                        Else
                            MsgBox("Developer Error - You have to use R_DataColumn for R_RadGridViewMover")
                            Exit Sub
                        End If
                    Next

                    ' This pass runs after the loop above, so resource IDs are already filled in
                    ' when setTextLanguageBased is called for each column that has a header.
                    For Each loColumn As Telerik.WinControls.UI.GridViewDataColumn In Me.Columns
                        If System.String.IsNullOrEmpty(loColumn.HeaderText) = False Then            '' jika sudah terlanjur di localize
                            loColumn.setTextLanguageBased(loColumn, Nothing)
                        End If
                    Next

                    ' The grid is read-only and multi-select, so rows change only by moving them
                    ' between grids.
                    AllowAddNewRow = False
                    AllowDeleteRow = False
                    AllowEditRow = False

                    MultiSelect = True

                    'drag drop location
                    Dim LoDragDropLocation As Telerik.WinControls.RadDragDropService = Me.GridViewElement.GetService(Of Telerik.WinControls.RadDragDropService)()
                    ' The three handlers are attached to the grid element's RadDragDropService,
                    ' which serves both the source and the target grid.
                    AddHandler LoDragDropLocation.PreviewDragStart, AddressOf PreviewDragStartService
                    AddHandler LoDragDropLocation.PreviewDragDrop, AddressOf PreviewDragDropService
                    AddHandler LoDragDropLocation.PreviewDragOver, AddressOf PreviewDragOverService

                    ' Data rows get RowSelectionGridBehavior in place of the behavior previously
                    ' registered for GridViewDataRowInfo.
                    Dim loGridBehavior As Telerik.WinControls.UI.BaseGridBehavior = CType(Me.GridBehavior, Telerik.WinControls.UI.BaseGridBehavior)
                    loGridBehavior.UnregisterBehavior(GetType(Telerik.WinControls.UI.GridViewDataRowInfo))
                    loGridBehavior.RegisterBehavior(GetType(Telerik.WinControls.UI.GridViewDataRowInfo), New RowSelectionGridBehavior())

                End If


            Catch ex As Exception
                loEx.Add(ex)
            End Try

            If loEx.Haserror = True Then
                _FormOwner.R_DisplayException(loEx)
            End If

        End If

    End Sub

    ''' <summary>
    ''' When OldStartingIndex is -1 and the current row is the first row, the selection is cleared
    ''' as the filter changes.
    ''' </summary>
    Private Sub R_RadGridViewDragDrop_FilterChanging(sender As Object, e As Telerik.WinControls.UI.GridViewCollectionChangingEventArgs) Handles MyBase.FilterChanging
        If e.OldStartingIndex = -1 AndAlso CType(sender, R_RadGridViewDragDrop).CurrentRow IsNot Nothing _
                AndAlso CType(sender, R_RadGridViewDragDrop).CurrentRow.Index = 0 Then
            CType(sender, R_RadGridViewDragDrop).ClearSelection() 'Note : aneh pada bagian OldStartingIndex klo bisa ngasi nilai diawal 0
        End If
    End Sub


    ''' <summary>
    ''' ShowGroupedColumns is turned on once the grid raises Initialized.
    ''' </summary>
    Private Sub R_RadGridView_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Dim loEx As New R_Exception

        Try
            Me.ShowGroupedColumns = True

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            Me._FormOwner.R_DisplayException(loEx)
        End If
    End Sub

#Region " Drag Drop "

    ''' <summary>
    ''' Every drag is allowed to start; filtering happens on drag-over and drop.
    ''' </summary>
    Private Sub PreviewDragStartService(ByVal sender As Object, ByVal e As Telerik.WinControls.PreviewDragStartEventArgs)
        e.CanStart = True
    End Sub

    ''' <summary>
    ''' Only dragged data row elements are handled here. The drop must land on a different
    ''' R_RadGridViewDragDrop; a drop on the same grid does nothing.
    ''' </summary>
    Private Sub PreviewDragDropService(ByVal sender As Object, ByVal e As Telerik.WinControls.RadDropEventArgs)
        Dim rowElement As Telerik.WinControls.UI.GridDataRowElement = TryCast(e.DragInstance, Telerik.WinControls.UI.GridDataRowElement)
        If IsNothing(rowElement) Then
            Return
        End If

        e.Handled = True  ' pada saat gambar drag 

        Dim item As Telerik.WinControls.RadItem = DirectCast(e.HitTarget, Telerik.WinControls.RadItem)
        Dim targetGrid As R_RadGridViewDragDrop = TryCast(item.ElementTree.Control, R_RadGridViewDragDrop)
        If IsNothing(targetGrid) Then
            Return
        End If
        Dim sourceGrid As R_RadGridViewDragDrop = DirectCast(rowElement.ElementTree.Control, R_RadGridViewDragDrop)
        If targetGrid Is sourceGrid Then
            Return
        End If
        Dim lnTargetIndex As Integer = targetGrid.RowCount

        ' A drop on the table area or a summary row targets the end of the grid.
        If TypeOf item Is Telerik.WinControls.UI.GridTableElement _
                Or TypeOf item Is Telerik.WinControls.UI.GridSummaryRowElement Then
            lnTargetIndex = targetGrid.Rows.Count
        Else    'untuk DataGridRow

            Dim LoDropRow As Telerik.WinControls.UI.GridDataRowElement = DirectCast(item, Telerik.WinControls.UI.GridDataRowElement)
            If Not IsNothing(LoDropRow) Then
                ' Example: a row 20 high at Index 3 has a midpoint of 10. Dropping at Y 14 gives
                ' index 4, and Y 6 gives 3.
                Dim lnMidPoint As Integer = CInt((LoDropRow.Size.Height / 2))
                lnTargetIndex = CInt(LoDropRow.RowInfo.Index)
                If e.DropLocation.Y > lnMidPoint Then
                    lnTargetIndex += 1
                End If
            End If

        End If

        ' An index of -1 is clamped to 0.
        If lnTargetIndex = -1 Then
            lnTargetIndex = 0
        End If

        Dim llCancel As Boolean

        ' The current row is added when it is missing from the selection, so a row dragged without
        ' being selected still moves.
        Dim loListRowInfoHasSelect As List(Of Telerik.WinControls.UI.GridViewRowInfo) = sourceGrid.SelectedRows.ToList
        If IsNothing(sourceGrid.CurrentRow) = False Then
            '' memasukan item yang di drag ke kumpulan row yang terpilih
            If loListRowInfoHasSelect.Contains(sourceGrid.CurrentRow) = False Then
                loListRowInfoHasSelect.Add(sourceGrid.CurrentRow)
            End If
        End If

        llCancel = False

        ' The source grid is asked first. The target grid is asked only if the source accepts, and
        ' both see the same row list.
        sourceGrid.R_Validate(R_eMoverStatus.Remove, loListRowInfoHasSelect, llCancel)

        If llCancel Then
            Exit Sub
        End If

        llCancel = False
        targetGrid.R_Validate(R_eMoverStatus.Insert, loListRowInfoHasSelect, llCancel)

        If llCancel Then
            Exit Sub
        End If

        ' The computed lnTargetIndex is passed along as lnIndex.
        _MoveRows(targetGrid, sourceGrid, loListRowInfoHasSelect, lnTargetIndex)

    End Sub

    Private Sub PreviewDragOverService(ByVal sender As Object, ByVal e As Telerik.WinControls.RadDragOverEventArgs)
        ' CanDrop is set only for data row drags. It becomes True only over a data row, the table
        ' area or a summary row; other drags leave it unchanged.
        If TypeOf (e.DragInstance) Is Telerik.WinControls.UI.GridDataRowElement Then 'Note : sepertinya code ini hanya provary untuk mendragdrop yang berbeda
            e.CanDrop = TypeOf e.HitTarget Is Telerik.WinControls.UI.GridDataRowElement _
                        Or TypeOf e.HitTarget Is Telerik.WinControls.UI.GridTableElement _
                        Or TypeOf e.HitTarget Is Telerik.WinControls.UI.GridSummaryRowElement
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Exceptions from the batch save are collected and shown by the owning form.
    ''' </summary>
    Protected Friend Overrides Sub R_SaveBatchClick()
        Dim loEx As R_Exception = New R_Exception
        Try
            _SaveBatchClick()

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' An empty grid saves nothing and raises no after-save. Otherwise the rows go to the save
    ''' service first, then the rows and the value R_Utility.Clone returns for the bound list are
    ''' passed to the after-save step.
    ''' </summary>
    Private Sub _SaveBatchClick()
        Dim loTmpClone As Object

        If Me.Rows.Count > 0 Then
            _RaiseServiceSaveBatch(Me.Rows)

            'Note : klo ada insert Setelah update dan insert di gridactybatch clickevent atau serviceSavebatch itu gidapa2in maka di remark
            loTmpClone = R_Utility.Clone(DirectCast(Me.DataSource, BindingSource).DataSource)
            _RaiseAfterSaveBatch(loTmpClone, Me.Rows)
        End If

    End Sub

End Class
