' Stand-in for Telerik UI for WinForms (not the real product): the grid's keyboard and mouse
' behaviours (registered per row type) and its drag and drop service, written from their callers
' in src/.

Namespace Telerik.WinControls.UI

    ''' <summary>
    ''' The grid's input behaviour. Keys go to the behaviour registered for the current row's type;
    ''' mouse presses to the behaviour of the row under the mouse.
    ''' </summary>
    Public Class BaseGridBehavior
        Private ReadOnly _oRowBehaviors As New Dictionary(Of Type, GridRowBehavior)
        Private _oGrid As RadGridView

        Public Sub New()
            RegisterBehavior(GetType(GridViewDataRowInfo), New GridDataRowBehavior())
            RegisterBehavior(GetType(GridViewNewRowInfo), New GridNewRowBehavior())
        End Sub

        Public ReadOnly Property GridControl As RadGridView
            Get
                Return _oGrid
            End Get
        End Property

        Friend Sub Initialize(ByVal poGrid As RadGridView)
            _oGrid = poGrid
        End Sub

        Public Sub RegisterBehavior(ByVal poRowType As Type, ByVal poBehavior As GridRowBehavior)
            poBehavior.Owner = Me
            _oRowBehaviors(poRowType) = poBehavior
        End Sub

        Public Function UnregisterBehavior(ByVal poRowType As Type) As Boolean
            Return _oRowBehaviors.Remove(poRowType)
        End Function

        ''' <summary>The behaviour of the row type, or of its nearest registered base type.</summary>
        Friend Function GetBehavior(ByVal poRowType As Type) As GridRowBehavior
            Dim loType As Type = poRowType
            While loType IsNot Nothing
                Dim loBehavior As GridRowBehavior = Nothing
                If _oRowBehaviors.TryGetValue(loType, loBehavior) Then Return loBehavior
                loType = loType.BaseType
            End While
            Return Nothing
        End Function

        Private Function CurrentBehavior() As GridRowBehavior
            If _oGrid Is Nothing Then Return Nothing
            Dim loRow As GridViewRowInfo = _oGrid.CurrentRow
            Return GetBehavior(If(loRow Is Nothing, GetType(GridViewDataRowInfo), loRow.GetType()))
        End Function

        Public Overridable Function ProcessKey(ByVal keys As KeyEventArgs) As Boolean
            Dim loBehavior As GridRowBehavior = CurrentBehavior()
            If loBehavior Is Nothing Then Return False
            Return loBehavior.ProcessKey(keys)
        End Function

        Public Overridable Function ProcessKeyDown(ByVal keys As KeyEventArgs) As Boolean
            Return ProcessKey(keys)
        End Function

        Friend Overridable Function ProcessKeyUp(ByVal keys As KeyEventArgs) As Boolean
            Return False
        End Function

        Friend Overridable Function ProcessKeyPress(ByVal keys As KeyPressEventArgs) As Boolean
            If _oGrid Is Nothing Then Return False
            Return _oGrid.TypeChar(keys.KeyChar)
        End Function

        Friend Overridable Function OnMouseDown(ByVal e As MouseEventArgs) As Boolean
            If _oGrid Is Nothing Then Return False
            Dim loRow As GridViewRowInfo = _oGrid.GetRowAtPoint(e.Location)
            If loRow Is Nothing Then Return False
            Dim loBehavior As GridRowBehavior = GetBehavior(loRow.GetType())
            If loBehavior Is Nothing Then Return False
            Return loBehavior.OnMouseDown(e)
        End Function
    End Class

    ''' <summary>What a row type does with keys and mouse presses.</summary>
    Public Class GridRowBehavior
        Friend Owner As BaseGridBehavior

        Public ReadOnly Property GridControl As RadGridView
            Get
                If Owner Is Nothing Then Return Nothing
                Return Owner.GridControl
            End Get
        End Property

        Public ReadOnly Property GridViewElement As RadGridViewElement
            Get
                If GridControl Is Nothing Then Return Nothing
                Return GridControl.GridViewElement
            End Get
        End Property

        Friend Overridable Function ProcessKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl Is Nothing Then Return False
            Select Case keys.KeyCode
                Case System.Windows.Forms.Keys.Enter : Return ProcessEnterKey(keys)
                Case System.Windows.Forms.Keys.Tab : Return ProcessTabKey(keys)
                Case System.Windows.Forms.Keys.Escape : Return ProcessEscapeKey(keys)
                Case System.Windows.Forms.Keys.F2 : Return ProcessF2Key(keys)
                Case System.Windows.Forms.Keys.Delete : Return ProcessDeleteKey(keys)
                Case System.Windows.Forms.Keys.Up : Return ProcessUpKey(keys)
                Case System.Windows.Forms.Keys.Down : Return ProcessDownKey(keys)
                Case System.Windows.Forms.Keys.Left : Return ProcessLeftKey(keys)
                Case System.Windows.Forms.Keys.Right : Return ProcessRightKey(keys)
            End Select
            Return False
        End Function

        ''' <summary>Ends the edit, then moves as EnterKeyMode says.</summary>
        Protected Overridable Function ProcessEnterKey(ByVal keys As KeyEventArgs) As Boolean
            Dim loGrid As RadGridView = GridControl
            If loGrid.IsInEditMode AndAlso Not loGrid.EndEdit() Then Return True
            Select Case loGrid.EnterKeyMode
                Case RadGridViewEnterKeyMode.EnterMovesToNextRow
                    loGrid.GridNavigator.SelectNextRow(1)
                Case RadGridViewEnterKeyMode.EnterMovesToNextCell
                    loGrid.GridNavigator.SelectNextColumn()
            End Select
            Return True
        End Function

        ''' <summary>Ends the edit and moves to the next (Shift: previous) cell, then row.</summary>
        Protected Overridable Function ProcessTabKey(ByVal keys As KeyEventArgs) As Boolean
            Dim loGrid As RadGridView = GridControl
            If loGrid.IsInEditMode AndAlso Not loGrid.EndEdit() Then Return True
            If keys.Shift Then
                If Not loGrid.GridNavigator.SelectPreviousColumn() Then
                    If loGrid.GridNavigator.SelectPreviousRow(1) Then
                        Dim loColumns As List(Of GridViewColumn) = loGrid.VisibleColumns()
                        If loColumns.Count > 0 Then loGrid.CurrentColumn = loColumns(loColumns.Count - 1)
                    End If
                End If
            ElseIf Not loGrid.GridNavigator.SelectNextColumn() Then
                If loGrid.GridNavigator.SelectNextRow(1) Then loGrid.GridNavigator.SelectFirstColumn()
            End If
            Return True
        End Function

        Friend Overridable Function ProcessEscapeKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return GridControl.CancelEdit()
            Return False
        End Function

        Friend Overridable Function ProcessF2Key(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return False
            Return GridControl.BeginEdit()
        End Function

        ''' <summary>Delete (not editing) removes the current row as the user's delete.</summary>
        Friend Overridable Function ProcessDeleteKey(ByVal keys As KeyEventArgs) As Boolean
            Dim loGrid As RadGridView = GridControl
            If loGrid.IsInEditMode OrElse Not loGrid.AllowDeleteRow OrElse loGrid.ReadOnly Then Return False
            Dim loRow As GridViewRowInfo = loGrid.CurrentRow
            If loRow Is Nothing OrElse TypeOf loRow Is GridViewNewRowInfo Then Return False
            loGrid.Rows.Remove(loRow)
            Return True
        End Function

        ''' <summary>Arrow keys move the current cell while no editor is open (an open editor keeps them).</summary>
        Friend Overridable Function ProcessUpKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return False
            GridControl.GridNavigator.SelectPreviousRow(1)
            Return True
        End Function

        Friend Overridable Function ProcessDownKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return False
            GridControl.GridNavigator.SelectNextRow(1)
            Return True
        End Function

        Friend Overridable Function ProcessLeftKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return False
            GridControl.GridNavigator.SelectPreviousColumn()
            Return True
        End Function

        Friend Overridable Function ProcessRightKey(ByVal keys As KeyEventArgs) As Boolean
            If GridControl.IsInEditMode Then Return False
            GridControl.GridNavigator.SelectNextColumn()
            Return True
        End Function

        Friend Overridable Function OnMouseDown(ByVal e As MouseEventArgs) As Boolean
            If e.Button = MouseButtons.Left Then Return OnMouseDownLeft(e)
            Return False
        End Function

        ''' <summary>Makes the cell under the mouse current.</summary>
        Protected Overridable Function OnMouseDownLeft(ByVal e As MouseEventArgs) As Boolean
            Dim loGrid As RadGridView = GridControl
            Dim loRow As GridViewRowInfo = loGrid.GetRowAtPoint(e.Location)
            Dim loColumn As GridViewColumn = loGrid.GetColumnAtPoint(e.Location)
            If loRow Is Nothing Then Return False
            loGrid.GridNavigator.Select(loRow, loColumn)
            Return False
        End Function

        ''' <summary>The data row element under the point (grid coordinates), Nothing when none.</summary>
        Protected Function GetRowAtPoint(ByVal poPoint As Point) As GridDataRowElement
            Dim loRow As GridViewRowInfo = GridControl.GetRowAtPoint(poPoint)
            If loRow Is Nothing Then Return Nothing
            Return TryCast(GridControl.GetRowElement(loRow), GridDataRowElement)
        End Function
    End Class

    Public Class GridDataRowBehavior
        Inherits GridRowBehavior
    End Class

    ''' <summary>The new row: Enter ends the edit and commits the pending row.</summary>
    Public Class GridNewRowBehavior
        Inherits GridRowBehavior

        Protected Overrides Function ProcessEnterKey(ByVal keys As KeyEventArgs) As Boolean
            Dim loGrid As RadGridView = GridControl
            If loGrid.IsInEditMode AndAlso Not loGrid.EndEdit() Then Return True
            loGrid.CommitNewRow()
            Return True
        End Function
    End Class

    ''' <summary>A dragged row as a picture of it (the grid's own row reordering).</summary>
    Public Class SnapshotDragItem
        Public Sub New(ByVal poItem As Telerik.WinControls.RadElement)
            Item = poItem
        End Sub
        Public ReadOnly Property Item As Telerik.WinControls.RadElement
    End Class

    ''' <summary>The grid's drag and drop service; an unhandled drop of a row reorders an unbound grid.</summary>
    Public Class RadGridViewDragDropService
        Inherits Telerik.WinControls.RadDragDropService

        Friend Sub New(ByVal poElement As RadGridViewElement)
            MyBase.New(poElement)
        End Sub

        Friend Overrides Sub PerformDrop(ByVal e As Telerik.WinControls.RadDropEventArgs)
            Dim loSource As GridRowElement = Nothing
            If TypeOf e.DragInstance Is SnapshotDragItem Then
                loSource = TryCast(DirectCast(e.DragInstance, SnapshotDragItem).Item, GridRowElement)
            Else
                loSource = TryCast(e.DragInstance, GridRowElement)
            End If
            Dim loTarget As GridRowElement = TryCast(e.HitTarget, GridRowElement)
            If loSource Is Nothing OrElse loTarget Is Nothing OrElse loSource.GridControl Is Nothing Then Return
            If loSource.GridControl IsNot loTarget.GridControl Then Return
            loSource.GridControl.MoveUnboundRow(loSource.RowInfo, loTarget.RowInfo.Index)
        End Sub
    End Class

End Namespace
