' Overrides Tab while a cell is edited in Edit mode so that focus moves only to editable cells of
' the current row. When no editable cell remains to the right, the edit is committed and row
' validation is raised. Tab in the last cell of the last row is swallowed.
Imports Telerik.WinControls.UI
Public Class R_GridDataRowBehavior
    Inherits GridDataRowBehavior
    Protected Overrides Function ProcessTabKey(ByVal keys As System.Windows.Forms.KeyEventArgs) As Boolean
        If keys.KeyData = System.Windows.Forms.Keys.Tab AndAlso MyBase.GridControl.IsInEditMode AndAlso CType(MyBase.GridControl, R_RadGridView).R_GridMode = R_eGridMode.Edit Then
            ' Returning True consumes Tab and does nothing more here;
            ' R_BaseGridBehavior.ProcessKey has its own branch for this same cell that raises
            ' validation.
            If MyBase.GridControl.GridNavigator.IsLastRow(Me.GridControl.CurrentRow) AndAlso MyBase.GridControl.GridNavigator.IsLastColumn(Me.GridControl.CurrentColumn) Then
                'return true if you do not want to do anything
                Return True
            Else

                Dim liCurIdx As Integer = Me.GridControl.CurrentColumn.Index
                Dim liColumnCount As Integer = Me.GridControl.Columns.Count

                ' Scans only the columns to the right, matching cells and columns by the same
                ' index. For example, with 5 columns, current index 2 and cells 3 and 4 read-only,
                ' nothing is found and row validation follows.
                For liIdx As Integer = liCurIdx + 1 To liColumnCount - 1
                    If GridControl.CurrentRow.Cells(liIdx).ReadOnly = False Then
                        GridControl.Columns(liIdx).IsCurrent = True
                        Return True
                    End If
                Next

                Dim loVal As New RowValidatingEventArgs(Me.GridControl.CurrentRow)
                Dim loValEd As New RowValidatedEventArgs(Me.GridControl.CurrentRow)

                With GridControl
                    .EndEdit()
                    .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidating, GridControl, loVal)

                    If (Not loVal.Cancel) Then
                        .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidated, GridControl, loValEd)
                        .CurrentRow.InvalidateRow()
                    End If
                End With

                ' Returns True even after validation, so Tab never moves on to the next row from
                ' this branch.
                Return True
            End If
        End If
        Return MyBase.ProcessTabKey(keys)
    End Function

End Class
