' A user control that moves data-bound items between a source grid and a target grid using four
' buttons: add, add all, remove and remove all. It also keeps two lists of the net changes.
' Assigning R_SourceGrid or R_TargetGrid links that grid back to this control. EndInit sets up
' both grids and hooks their DataBindingComplete events, but only at run time. The click handlers
' collect rows and pass them to CollectAdd or CollectRemove. Those two methods shift each row's
' DataBoundItem between the grids' data sources and then refresh which buttons are enabled.
Option Compare Text
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports ALRATEC_Common
Imports LanreNixResources
Public Class R_MoverUpDown
    Implements ISupportInitialize

    ''' <summary>
    ''' The two lists record net change, so moving an item back cancels its earlier entry instead of
    ''' adding it to the opposite list. For example, if item X goes to the target, X is added to
    ''' _oCollectionAdd; if X then comes back, it is only removed from _oCollectionAdd, leaving both
    ''' lists empty.
    ''' </summary>
    Public _oCollectionAdd As New List(Of Object)
    Public _oCollectionRemove As New List(Of Object)

    Private _SourceGrid As R_RadGridViewDragDrop = Nothing
    Private _TargetGrid As R_RadGridViewDragDrop = Nothing

    Private _AddButton As R_RadButton = rrbAdd
    Private _RemoveButton As R_RadButton = rrbRemove
    Private _AddAllButton As R_RadButton = rrbAddAll
    Private _RemoveAllButton As R_RadButton = rrbRemoveAll

    <Category("Sollania Mover Grid")> _
    Public Property R_SourceGrid() As R_RadGridViewDragDrop
        Get
            Return _SourceGrid
        End Get
        Set(ByVal value As R_RadGridViewDragDrop)
            ' The setter dereferences value, so assigning Nothing throws. The back-reference lets
            ' the drag-drop grid reach this mover.
            _SourceGrid = value
            _SourceGrid._MoverUpDown = Me
        End Set
    End Property

    <Category("Sollania Mover Grid")> _
    Public Property R_TargetGrid() As R_RadGridViewDragDrop
        Get
            Return _TargetGrid
        End Get
        Set(ByVal value As R_RadGridViewDragDrop)
            _TargetGrid = value
            _TargetGrid._MoverUpDown = Me
        End Set
    End Property

    <Browsable(False)> _
    Public Sub CollectAdd(ByVal poListEntity As List(Of GridViewRowInfo))

        ' Grid refresh is suspended while the items move. The Finally block ends the update on
        ' both grids even if a data-source call throws.
        _SourceGrid.BeginUpdate()
        _TargetGrid.BeginUpdate()
        Try

            ' Walking backward appends items to the target in reverse order. For example, rows A,
            ' B and C arrive as C, B, A.
            For lcount = poListEntity.Count - 1 To 0 Step -1

                Dim ploEntity As GridViewRowInfo = poListEntity(lcount)
                ' Only data rows are moved; other row types are skipped.
                If TypeOf ploEntity Is GridViewDataRowInfo Then
                    ' An item is recorded as added only if it was not already pending removal.
                    ' Otherwise its pending removal is cancelled.
                    If _oCollectionRemove.Contains(ploEntity.DataBoundItem) Then
                        _oCollectionRemove.Remove(ploEntity.DataBoundItem)
                    Else
                        _oCollectionAdd.Add(ploEntity.DataBoundItem)
                    End If

                    _SourceGrid.DataSource.Remove(ploEntity.DataBoundItem)
                    _TargetGrid.DataSource.Add(ploEntity.DataBoundItem)

                End If
            Next

        Finally
            _SourceGrid.EndUpdate(True)
            _TargetGrid.EndUpdate(True)
        End Try
        ' Buttons are re-evaluated against the new item counts after the move.
        EnableDisableButton()
    End Sub

    <Browsable(False)> _
    Public Sub CollectRemove(ByVal poListEntity As List(Of GridViewRowInfo))

        _SourceGrid.BeginUpdate()
        _TargetGrid.BeginUpdate()
        Try

            ' This mirrors CollectAdd with the roles of the grids and the two lists swapped.
            For lcount = poListEntity.Count - 1 To 0 Step -1

                Dim ploEntity As GridViewRowInfo = poListEntity(lcount)
                If TypeOf ploEntity Is GridViewDataRowInfo Then
                    ' An item that was pending addition just loses that entry. Any other item is
                    ' recorded as removed.
                    If _oCollectionAdd.Contains(ploEntity.DataBoundItem) Then
                        _oCollectionAdd.Remove(ploEntity.DataBoundItem)
                    Else
                        _oCollectionRemove.Add(ploEntity.DataBoundItem)
                    End If

                    _TargetGrid.DataSource.Remove(ploEntity.DataBoundItem)
                    _SourceGrid.DataSource.Add(ploEntity.DataBoundItem)

                End If
            Next

        Finally
            _SourceGrid.EndUpdate(True)
            _TargetGrid.EndUpdate(True)
        End Try
        EnableDisableButton()
    End Sub

    Public Sub EnableDisableButton()
        ' If either data source is unset, the buttons keep their current state. A side with zero
        ' items disables its two buttons.
        If _SourceGrid.DataSource IsNot Nothing AndAlso _TargetGrid.DataSource IsNot Nothing Then
            If _SourceGrid.DataSource.Count <= 0 Then
                rrbAdd.Enabled = False
                rrbAddAll.Enabled = False
            Else
                rrbAdd.Enabled = True
                rrbAddAll.Enabled = True
            End If

            If _TargetGrid.DataSource.Count <= 0 Then
                rrbRemove.Enabled = False
                rrbRemoveAll.Enabled = False
            Else
                rrbRemove.Enabled = True
                rrbRemoveAll.Enabled = True
            End If
        End If
    End Sub

    Private Sub rrbAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rrbAddAll.Click
        Try
            ' ToList takes a snapshot, so removing items from the data source does not disturb the
            ' loop.
            CollectAdd(_SourceGrid.Rows.ToList)
        Catch ex As Exception
            ' Errors are shown in a critical message box rather than passed on to the caller.
            MsgBox("R_Mover - AddAll_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rrbAdd.Click
        Try
            Dim lcCollection As List(Of GridViewRowInfo)
            ' The current row is added to the selected rows if it is not already among them. This
            ' way a focused but unselected row still moves, and no row is moved twice.
            lcCollection = _SourceGrid.SelectedRows.ToList

            If Not IsNothing(_SourceGrid.CurrentRow) Then
                Dim ltCurrentRow As GridViewRowInfo = _SourceGrid.CurrentRow
                If Not lcCollection.Contains(ltCurrentRow) Then lcCollection.Add(ltCurrentRow)
            End If

            CollectAdd(lcCollection)
        Catch ex As Exception
            MsgBox("R_Mover - Add_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rrbRemove.Click
        Try
            Dim lcCollection As List(Of GridViewRowInfo)
            ' Same row gathering as the add button, taken from the target grid.
            lcCollection = _TargetGrid.SelectedRows.ToList

            If Not IsNothing(_TargetGrid.CurrentRow) Then
                Dim ltCurrentRow As GridViewRowInfo = _TargetGrid.CurrentRow
                If Not lcCollection.Contains(ltCurrentRow) Then lcCollection.Add(ltCurrentRow)
            End If

            CollectRemove(lcCollection)
        Catch ex As Exception
            MsgBox("R_Mover - Remove_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Private Sub rrbRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rrbRemoveAll.Click
        Try
            ' Uses a snapshot of every target row, like add all.
            CollectRemove(_TargetGrid.Rows.ToList)

        Catch ex As Exception
            MsgBox("R_Mover - RemoveAll_Click - " & ex.Message.ToString.Trim, MsgBoxStyle.Critical, "R_Mover")
        End Try
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit

    End Sub

    ''' <summary>
    ''' This runs after designer-set properties are applied, so the grids are assigned by this
    ''' point. A missing grid only shows a message, and its handler is not attached.
    ''' </summary>
    Public Sub EndInit() Implements ISupportInitialize.EndInit
        If Not Me.DesignMode Then
            If _SourceGrid Is Nothing Then
                MsgBox("You have to choose Source Grid for mover", MsgBoxStyle.Critical, "R_Mover")
            Else
                _SourceGrid.ShowGroupPanel = False
                _SourceGrid.AllowAddNewRow = False
                _SourceGrid.AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill
            End If

            If _TargetGrid Is Nothing Then
                MsgBox("You have to choose Target Grid for mover", MsgBoxStyle.Critical, "R_Mover")
            Else
                _TargetGrid.AllowAddNewRow = False
                _TargetGrid.ShowGroupPanel = False
                _TargetGrid.AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill
            End If

            If _SourceGrid IsNot Nothing Then AddHandler _SourceGrid.DataBindingComplete, AddressOf _DataBindingSourceComplete
            If _TargetGrid IsNot Nothing Then AddHandler _TargetGrid.DataBindingComplete, AddressOf _DataBindingTargetComplete

            ' The tooltips label adding as moving toward the bottom and removing as moving toward
            ' the top.
            rrbAddAll.ButtonElement.ToolTipText = "Bottom All"
            rrbAdd.ButtonElement.ToolTipText = "Bottom"
            rrbRemove.ButtonElement.ToolTipText = "Top"
            rrbRemoveAll.ButtonElement.ToolTipText = "Top All"

        End If
    End Sub

    ''' <summary>
    ''' This updates only the source-side buttons after a rebind, so it works even when the other
    ''' grid has no data source yet.
    ''' </summary>
    Private Sub _DataBindingSourceComplete(sender As System.Object, e As Telerik.WinControls.UI.GridViewBindingCompleteEventArgs)
        If _SourceGrid.DataSource Is Nothing Then Exit Sub
        If _SourceGrid.DataSource.Count <= 0 Then
            rrbAdd.Enabled = False
            rrbAddAll.Enabled = False
        Else
            rrbAdd.Enabled = True
            rrbAddAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' This updates only the target-side buttons after a rebind, mirroring the source handler.
    ''' </summary>
    Private Sub _DataBindingTargetComplete(sender As System.Object, e As Telerik.WinControls.UI.GridViewBindingCompleteEventArgs)
        If _TargetGrid.DataSource Is Nothing Then Exit Sub
        If _TargetGrid.DataSource.Count <= 0 Then
            rrbRemove.Enabled = False
            rrbRemoveAll.Enabled = False
        Else
            rrbRemove.Enabled = True
            rrbRemoveAll.Enabled = True
        End If
    End Sub

End Class
