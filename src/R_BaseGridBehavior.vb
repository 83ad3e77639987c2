' Adjusts grid key handling according to R_GridMode of the owning R_RadGridView. In Edit mode, Tab
' in the last cell of the last row commits the edit and raises row validation. Enter in Edit mode
' also commits the edit, and raises row validation when the current row is the last one.
' Validation means RowValidating and then, unless cancelled, RowValidated through the master
' template's dispatcher. In Add mode, Enter starts editing. Both methods end by passing the key to
' the base behavior.
Imports Telerik.WinControls.UI
Public Class R_BaseGridBehavior
    Inherits BaseGridBehavior
    Public Overrides Function ProcessKey(ByVal keys As System.Windows.Forms.KeyEventArgs) As Boolean

        ' AndAlso short-circuits, so the cast to R_RadGridView runs only while a cell is being
        ' edited. GridControl must be that type or the cast throws.
        If keys.KeyData = System.Windows.Forms.Keys.Tab AndAlso MyBase.GridControl.IsInEditMode AndAlso CType(MyBase.GridControl, R_RadGridView).R_GridMode = R_eGridMode.Edit Then
            If MyBase.GridControl.GridNavigator.IsLastRow(Me.GridControl.CurrentRow) AndAlso MyBase.GridControl.GridNavigator.IsLastColumn(Me.GridControl.CurrentColumn) Then

                Dim loVal As New RowValidatingEventArgs(Me.GridControl.CurrentRow)
                Dim loValEd As New RowValidatedEventArgs(Me.GridControl.CurrentRow)

                With GridControl
                    ' The edit is committed before RowValidating is raised, so validation handlers
                    ' see the new cell value.
                    .EndEdit()
                    .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidating, GridControl, loVal)

                    If (Not loVal.Cancel) Then
                        .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidated, GridControl, loValEd)
                        .CurrentRow.InvalidateRow()
                    End If
                End With
            End If
        End If
        Return MyBase.ProcessKey(keys)
    End Function

    Public Overrides Function ProcessKeyDown(ByVal keys As KeyEventArgs) As Boolean
        ' Here the cast is evaluated before IsInEditMode, so every Enter press needs GridControl
        ' to be an R_RadGridView.
        If keys.KeyData = System.Windows.Forms.Keys.Enter AndAlso CType(MyBase.GridControl, R_RadGridView).R_GridMode = R_eGridMode.Edit AndAlso MyBase.GridControl.IsInEditMode Then
            ' In Edit mode Enter always commits the edit; the validation below is raised only when
            ' the current row is the last one.
            MyBase.GridControl.EndEdit()

            If MyBase.GridControl.GridNavigator.IsLastRow(Me.GridControl.CurrentRow) Then

                Dim loVal As New RowValidatingEventArgs(Me.GridControl.CurrentRow)
                Dim loValEd As New RowValidatedEventArgs(Me.GridControl.CurrentRow)

                With GridControl
                    .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidating, GridControl, loVal)

                    If (Not loVal.Cancel) Then
                        .MasterTemplate.EventDispatcher.RaiseEvent(EventDispatcher.RowValidated, GridControl, loValEd)
                        .CurrentRow.InvalidateRow()
                    End If
                End With
            End If

        ElseIf keys.KeyData = System.Windows.Forms.Keys.Enter AndAlso CType(MyBase.GridControl, R_RadGridView).R_GridMode = R_eGridMode.Add AndAlso Not MyBase.GridControl.IsInEditMode Then

            If MyBase.GridControl.CurrentColumn.ReadOnly = False Then
            End If

            ' In Add mode, Enter on a cell that is not being edited opens its editor before the
            ' base behavior handles the key.
            MyBase.GridControl.BeginEdit()
        End If

        Return MyBase.ProcessKeyDown(keys)
    End Function

End Class
