' A Telerik grid row behavior that starts the grid's drag-drop service on a left mouse press over
' a data row, then hands the press to the base behavior.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports System.Windows.Forms

Public Class RowSelectionGridBehavior
    Inherits GridDataRowBehavior

    Protected Overrides Function OnMouseDownLeft(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

        Dim loRow As GridDataRowElement = GetRowAtPoint(e.Location)

        If Not IsNothing(loRow) Then
            Dim loDrag As RadGridViewDragDropService = GridViewElement.GetService(Of RadDragDropService)()
            loDrag.Start(loRow)
        End If

        Return MyBase.OnMouseDownLeft(e)
    End Function

End Class
