' Moves data-bound items between a source grid and a target grid, and records the net change in
' two public lists. Button clicks collect rows and pass them to CollectAdd or CollectRemove. Each
' of these asks both grids to validate the move, then shifts the bound items from one DataSource
' to the other. It then refreshes the enabled state of the four buttons. EndInit must run with
' both grids assigned, because it configures the grids and wires the binding handlers that set the
' buttons' initial state.
Option Compare Text
Imports System.ComponentModel
Imports Telerik.WinControls.UI

Public Partial Class R_Mover
    Implements ISupportInitialize

    ''' <summary>
    ''' Items moved into the target grid that were not removed from it earlier in this session.
    ''' Together with _oCollectionRemove, this list holds net changes, so an item is never in both
    ''' lists.
    ''' </summary>
    Public _oCollectionAdd As New List(Of Object)
    ''' <summary>
    ''' Items moved out of the target grid that were not added to it earlier in this session.
    ''' </summary>
    Public _oCollectionRemove As New List(Of Object)

    Private _SourceGrid As R_RadGridViewDragDrop = Nothing
    Private _TargetGrid As R_RadGridViewDragDrop = Nothing
    Private _AddButton As R_RadButton = rrbAdd
    Private _RemoveButton As R_RadButton = rrbRemove
    Private _AddAllButton As R_RadButton = rrbAddAll
    Private _RemoveAllButton As R_RadButton = rrbRemoveAll

    <Category("Sollania Mover Grid")>
    Public Property R_SourceGrid As R_RadGridViewDragDrop
        Get
            Return _SourceGrid
        End Get
        Set(value As R_RadGridViewDragDrop)
            _SourceGrid = value
            ' Gives the grid a back-reference to this mover.
            _SourceGrid._Mover = Me
        End Set
    End Property

    <Category("Sollania Mover Grid")>
    Public Property R_TargetGrid As R_RadGridViewDragDrop
        Get
            Return _TargetGrid
        End Get
        Set(value As R_RadGridViewDragDrop)
            _TargetGrid = value
            _TargetGrid._Mover = Me
        End Set
    End Property

    <Browsable(False)>
    Public Sub CollectAdd(ByVal poListEntity As List(Of GridViewRowInfo))
        Dim llCancel As Boolean = False

        ' Cek apakah boleh di remove
        _SourceGrid.R_Validate(R_eMoverStatus.Remove, poListEntity, llCancel)
        If llCancel Then
            Exit Sub
        End If

        ' Cek apakah boleh di add
        llCancel = False
        ' The flag is reset before the second validation, so only this grid's answer decides the
        ' insert check.
        _TargetGrid.R_Validate(R_eMoverStatus.Insert, poListEntity, llCancel)
        If llCancel Then
            Exit Sub
        End If


        ' Suspends both grids' refresh during the move, and EndUpdate(True) afterwards refreshes
        ' each grid once.
        _SourceGrid.BeginUpdate()
        _TargetGrid.BeginUpdate()
        ' Walks the list backwards, so each item is removed and added in reverse list order.
        For i = poListEntity.Count - 1 To 0 Step -1
            Dim loResult As GridViewRowInfo = poListEntity(i)

            ' Only data rows are moved; other row kinds in the list are skipped.
            If TypeOf loResult Is GridViewDataRowInfo Then
                ' Cancels an earlier removal instead of recording an add. For example, an item
                ' first moved left lands in _oCollectionRemove; moving it right again deletes that
                ' entry, and it ends up in neither list.
                If _oCollectionRemove.Contains(loResult.DataBoundItem) Then
                    _oCollectionRemove.Remove(loResult.DataBoundItem)
                Else
                    _oCollectionAdd.Add(loResult.DataBoundItem)
                End If
                _SourceGrid.DataSource.Remove(loResult.DataBoundItem)
                _TargetGrid.DataSource.Add(loResult.DataBoundItem)
            End If
        Next
        _SourceGrid.EndUpdate(True)
        _TargetGrid.EndUpdate(True)

        Me.EnableDisableButton()
    End Sub

    <Browsable(False)>
    Public Sub CollectRemove(ByVal poListEntity As List(Of GridViewRowInfo))
        Dim llCancel As Boolean = False

        ' Cek apakah boleh di remove
        _TargetGrid.R_Validate(R_eMoverStatus.Remove, poListEntity, llCancel)
        If llCancel Then
            Exit Sub
        End If

        ' Cek apakah boleh di add
        llCancel = False
        _SourceGrid.R_Validate(R_eMoverStatus.Insert, poListEntity, llCancel)
        If llCancel Then
            Exit Sub
        End If

        _SourceGrid.BeginUpdate()
        _TargetGrid.BeginUpdate()
        For i = poListEntity.Count - 1 To 0 Step -1
            Dim loResult As GridViewRowInfo = poListEntity(i)

            If TypeOf loResult Is GridViewDataRowInfo Then
                ' An item added earlier in this session simply loses its add record, so moving it
                ' back leaves no net change.
                If _oCollectionAdd.Contains(loResult.DataBoundItem) Then
                    _oCollectionAdd.Remove(loResult.DataBoundItem)
                Else
                    _oCollectionRemove.Add(loResult.DataBoundItem)
                End If
                _TargetGrid.DataSource.Remove(loResult.DataBoundItem)
                _SourceGrid.DataSource.Add(loResult.DataBoundItem)
            End If
        Next
        _SourceGrid.EndUpdate(True)
        _TargetGrid.EndUpdate(True)

        Me.EnableDisableButton()
    End Sub

    ''' <summary>
    ''' Enables Add and Add All only when the source has items, and Remove and Remove All only when
    ''' the target has items. It does nothing while either grid has no data source.
    ''' </summary>
    Public Sub EnableDisableButton()
        If _SourceGrid.DataSource IsNot Nothing AndAlso _TargetGrid.DataSource IsNot Nothing Then
            If _SourceGrid.DataSource.Count <= 0 Then
                Me.rrbAdd.Enabled = False
                Me.rrbAddAll.Enabled = False
            Else
                Me.rrbAdd.Enabled = True
                Me.rrbAddAll.Enabled = True
            End If

            If _TargetGrid.DataSource.Count <= 0 Then
                Me.rrbRemove.Enabled = False
                Me.rrbRemoveAll.Enabled = False
            Else
                Me.rrbRemove.Enabled = True
                Me.rrbRemoveAll.Enabled = True
            End If
        End If
    End Sub

    Private Sub rrbAddAll_Click(sender As Object, e As EventArgs) Handles rrbAddAll.Click
        Try
            ' Passes every child row of the source grid; CollectAdd then drops any non-data rows.
            CollectAdd(_SourceGrid.ChildRows.ToList)
        Catch ex As Exception
            MsgBox("R_Mover - AddAll_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbAdd_Click(sender As Object, e As EventArgs) Handles rrbAdd.Click
        Try
            ' Takes the selected rows and also the current row when it is not selected, so a
            ' focused but unselected row still moves.
            Dim RowChildSelected = _SourceGrid.SelectedRows.ToList
            If Not IsNothing(_SourceGrid.CurrentRow) Then
                Dim lrCurrentRow = _SourceGrid.CurrentRow
                If Not RowChildSelected.Contains(lrCurrentRow) Then
                    RowChildSelected.Add(lrCurrentRow)
                End If
            End If
            CollectAdd(RowChildSelected)
        Catch ex As Exception
            ' Any exception during the move is shown in a message box instead of propagating from
            ' the click handler.
            MsgBox("R_Mover - Add_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbRemove_Click(sender As Object, e As EventArgs) Handles rrbRemove.Click
        Try
            Dim RowChildSelected = _TargetGrid.SelectedRows.ToList
            If Not IsNothing(_TargetGrid.CurrentRow) Then
                Dim lrCurrentRow = _TargetGrid.CurrentRow
                If Not RowChildSelected.Contains(lrCurrentRow) Then
                    RowChildSelected.Add(lrCurrentRow)
                End If
            End If
            CollectRemove(RowChildSelected)
        Catch ex As Exception
            MsgBox("R_Mover - Remove_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbRemoveAll_Click(sender As Object, e As EventArgs) Handles rrbRemoveAll.Click
        Try
            CollectRemove(_TargetGrid.ChildRows.ToList)
        Catch ex As Exception
            MsgBox("R_Mover - RemoveAll_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    ''' <summary>
    ''' No setup is needed before properties are assigned; all wiring happens in EndInit.
    ''' </summary>
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit

    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        ' Runs only at run time, after the designer has assigned R_SourceGrid and R_TargetGrid. A
        ' missing grid is reported with a message, and that grid is left unconfigured.
        If Me.DesignMode = False Then
            If _SourceGrid Is Nothing Then
                MsgBox("You have to choose Source Grid for mover", MsgBoxStyle.Critical, "R_Mover")
            Else
                _SourceGrid.ShowGroupPanel = False
                _SourceGrid.AllowAddNewRow = False
                _SourceGrid.AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill
                ' Sets the Add buttons' state whenever the source grid finishes binding, since
                ' binding replaces the data outside CollectAdd and CollectRemove.
                AddHandler _SourceGrid.DataBindingComplete, AddressOf _DataBindingSourceComplete
            End If

            If _TargetGrid Is Nothing Then
                MsgBox("You have to choose Target Grid for mover", MsgBoxStyle.Critical, "R_Mover")
            Else
                _TargetGrid.AllowAddNewRow = False
                _TargetGrid.ShowGroupPanel = False
                _TargetGrid.AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill
                AddHandler _TargetGrid.DataBindingComplete, AddressOf _DataBindingTargetComplete
            End If

            ' Left to right is source to target, so Add moves items right and Remove moves them
            ' left.
            Me.rrbAddAll.ButtonElement.ToolTipText = "Right All"
            Me.rrbAdd.ButtonElement.ToolTipText = "Right"
            Me.rrbRemove.ButtonElement.ToolTipText = "Left"
            Me.rrbRemoveAll.ButtonElement.ToolTipText = "Left All"
        End If
    End Sub

    ''' <summary>
    ''' Enables the Add buttons only when the newly bound source has at least one item. A Nothing
    ''' data source leaves the buttons as they were.
    ''' </summary>
    Private Sub _DataBindingSourceComplete(sender As Object, e As GridViewBindingCompleteEventArgs)
        If _SourceGrid.DataSource Is Nothing Then
            Exit Sub
        End If
        If _SourceGrid.DataSource.Count <= 0 Then
            Me.rrbAdd.Enabled = False
            Me.rrbAddAll.Enabled = False
        Else
            Me.rrbAdd.Enabled = True
            Me.rrbAddAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the source handler, applied to the target grid and the Remove buttons.
    ''' </summary>
    Private Sub _DataBindingTargetComplete(sender As Object, e As GridViewBindingCompleteEventArgs)
        If _TargetGrid.DataSource Is Nothing Then
            Exit Sub
        End If
        If _TargetGrid.DataSource.Count <= 0 Then
            Me.rrbRemove.Enabled = False
            Me.rrbRemoveAll.Enabled = False
        Else
            Me.rrbRemove.Enabled = True
            Me.rrbRemoveAll.Enabled = True
        End If
    End Sub
End Class
