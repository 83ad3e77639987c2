' Stand-in for Telerik UI for WinForms (not the real product): the grid's elements (grid, table,
' row and cell elements) and its navigator, written from their callers in src/.
Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    ''' <summary>The grid's main element: services and the current column.</summary>
    Public Class RadGridViewElement
        Inherits Telerik.WinControls.RadElement

        Friend Sub New(ByVal poGrid As RadGridView)
            GridControl = poGrid
        End Sub

        Friend ReadOnly Property GridControl As RadGridView

        Public ReadOnly Property CurrentColumn As GridViewColumn
            Get
                Return GridControl.CurrentColumn
            End Get
        End Property


        ''' <summary>The grid's service of that type (the drag and drop service).</summary>
        Public Function GetService(Of T As Class)() As T
            Return TryCast(GridControl.DragDropService, T)
        End Function
    End Class

    ''' <summary>A scroll position (first row shown, first pixel shown).</summary>
    Public Class GridScrollBar
        Private _nValue As Integer
        Friend Sub New(ByVal poGrid As RadGridView)
            _oGrid = poGrid
        End Sub
        Private ReadOnly _oGrid As RadGridView
        Public Property Value As Integer
            Get
                Return _nValue
            End Get
            Set(value As Integer)
                _nValue = Math.Max(0, value)
                _oGrid.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>The table area that shows the rows.</summary>
    Public Class GridTableElement
        Inherits Telerik.WinControls.RadItem

        Friend Sub New(ByVal poGrid As RadGridView)
            GridControl = poGrid
            VScrollBar = New GridScrollBar(poGrid)
            HScrollBar = New GridScrollBar(poGrid)
        End Sub

        Friend ReadOnly Property GridControl As RadGridView
        Public ReadOnly Property VScrollBar As GridScrollBar
        Public ReadOnly Property HScrollBar As GridScrollBar
        Public Property RowHeight As Integer = 20

        ''' <summary>The element that shows the row.</summary>
        Public Function GetRowElement(ByVal poRow As GridViewRowInfo) As GridRowElement
            Return GridControl.GetRowElement(poRow)
        End Function

        Public Sub UpdateView()
            GridControl.Invalidate()
        End Sub

        ''' <summary>Scrolls so that the row is shown.</summary>
        Public Sub ScrollToRow(ByVal poRow As GridViewRowInfo)
            If poRow Is Nothing OrElse Not GridControl.IsHandleCreated OrElse GridControl.ClientSize.Height <= 0 Then Return
            Dim lnIndex As Integer = GridControl.DisplayLineOf(poRow)
            If lnIndex < 0 Then Return
            Dim lnVisible As Integer = GridControl.VisibleRowCapacity
            If lnIndex < VScrollBar.Value Then
                VScrollBar.Value = lnIndex
            ElseIf lnIndex >= VScrollBar.Value + lnVisible Then
                VScrollBar.Value = lnIndex - lnVisible + 1
            End If
        End Sub
    End Class

    ''' <summary>The element that shows a row.</summary>
    Public Class GridRowElement
        Inherits Telerik.WinControls.RadItem

        Public Sub New()
        End Sub

        Public Property RowInfo As GridViewRowInfo

        Friend ReadOnly Property GridControl As RadGridView
            Get
                If RowInfo Is Nothing Then Return Nothing
                Return RowInfo.Grid
            End Get
        End Property

    End Class

    Public Class GridDataRowElement
        Inherits GridRowElement
    End Class

    Friend Class GridNewRowElement
        Inherits GridRowElement
    End Class

    Public Class GridSummaryRowElement
        Inherits GridRowElement
    End Class

    ''' <summary>The element that shows a cell; Initialize binds it to its column and row.</summary>
    Public Class GridDataCellElement
        Inherits LightVisualElement

        Private _oColumn As GridViewColumn
        Private _oRowElement As GridRowElement

        Public Sub New(ByVal column As GridViewColumn, ByVal row As GridRowElement)
            MyBase.New()
            Initialize(column, row)
        End Sub

        Public Overridable Sub Initialize(ByVal column As GridViewColumn, ByVal row As GridRowElement)
            _oColumn = column
            _oRowElement = row
        End Sub

        Public ReadOnly Property ColumnInfo As GridViewColumn
            Get
                Return _oColumn
            End Get
        End Property

        Friend ReadOnly Property RowInfo As GridViewRowInfo
            Get
                If _oRowElement Is Nothing Then Return Nothing
                Return _oRowElement.RowInfo
            End Get
        End Property

        Public ReadOnly Property GridControl As RadGridView
            Get
                If _oRowElement Is Nothing Then Return Nothing
                Return _oRowElement.GridControl
            End Get
        End Property

        ''' <summary>The cell's value (read from its row).</summary>
        Public Property Value As Object
            Get
                If RowInfo Is Nothing OrElse _oColumn Is Nothing Then Return Nothing
                Return RowInfo.GetValue(_oColumn)
            End Get
            Set(value As Object)
                If RowInfo Is Nothing OrElse _oColumn Is Nothing Then Return
                RowInfo.GetCell(_oColumn).Value = value
            End Set
        End Property

        Protected Overridable Sub SetContentCore(ByVal value As Object)
            If _oColumn Is Nothing Then
                Text = ""
            Else
                Text = _oColumn.FormatValue(value)
            End If
        End Sub

        Public Overridable Function IsCompatible(ByVal data As GridViewColumn, ByVal context As Object) As Boolean
            Return True
        End Function

        Protected Overridable Sub OnColumnPropertyChanged(ByVal e As Telerik.WinControls.RadPropertyChangedEventArgs)
        End Sub

        Friend Sub RaiseColumnPropertyChanged(ByVal e As Telerik.WinControls.RadPropertyChangedEventArgs)
            OnColumnPropertyChanged(e)
        End Sub

        Protected Overridable ReadOnly Property ThemeEffectiveType As Type
            Get
                Return Me.GetType()
            End Get
        End Property

        Public Sub InvalidateMeasure(ByVal plRecursive As Boolean)
            Invalidate()
        End Sub

        Public Sub UpdateLayout()
            If GridControl IsNot Nothing Then GridControl.Invalidate()
        End Sub
    End Class

    Public Class GridDateTimeCellElement
        Inherits GridDataCellElement
        Public Sub New(ByVal column As GridViewColumn, ByVal row As GridRowElement)
            MyBase.New(column, row)
        End Sub
    End Class

    Public Class GridBrowseCellElement
        Inherits GridDataCellElement
        Public Sub New(ByVal column As GridViewColumn, ByVal row As GridRowElement)
            MyBase.New(column, row)
        End Sub
    End Class

    Friend Class GridCheckBoxCellElement
        Inherits GridDataCellElement
        Public Sub New(ByVal column As GridViewColumn, ByVal row As GridRowElement)
            MyBase.New(column, row)
        End Sub
    End Class

    ''' <summary>Moves the grid's current row and column.</summary>
    Public Class GridNavigator
        Private ReadOnly _oGrid As RadGridView

        Friend Sub New(ByVal poGrid As RadGridView)
            _oGrid = poGrid
        End Sub

        Public Function IsLastRow(ByVal poRow As GridViewRowInfo) As Boolean
            If poRow Is Nothing Then Return False
            If TypeOf poRow Is GridViewNewRowInfo Then Return _oGrid.Rows.Count = 0
            Return poRow.Index = _oGrid.Rows.Count - 1
        End Function

        Public Function IsLastColumn(ByVal poColumn As GridViewColumn) As Boolean
            Dim loColumns As List(Of GridViewColumn) = _oGrid.VisibleColumns()
            Return poColumn IsNot Nothing AndAlso loColumns.Count > 0 AndAlso loColumns(loColumns.Count - 1) Is poColumn
        End Function

        Public Function [Select](ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn) As Boolean
            _oGrid.CurrentRow = poRow
            If _oGrid.CurrentRow IsNot poRow Then Return False
            If poColumn IsNot Nothing Then _oGrid.CurrentColumn = poColumn
            Return True
        End Function

        Public Function SelectLastRow() As Boolean
            If _oGrid.Rows.Count = 0 Then Return False
            Return [Select](_oGrid.Rows(_oGrid.Rows.Count - 1), Nothing)
        End Function

        Public Function SelectFirstColumn() As Boolean
            Dim loColumns As List(Of GridViewColumn) = _oGrid.VisibleColumns()
            If loColumns.Count = 0 Then Return False
            _oGrid.CurrentColumn = loColumns(0)
            Return True
        End Function

        Friend Function SelectNextRow(ByVal pnStep As Integer) As Boolean
            Return MoveRow(pnStep)
        End Function

        Friend Function SelectPreviousRow(ByVal pnStep As Integer) As Boolean
            Return MoveRow(-pnStep)
        End Function

        Friend Function SelectNextColumn() As Boolean
            Return MoveColumn(1)
        End Function

        Friend Function SelectPreviousColumn() As Boolean
            Return MoveColumn(-1)
        End Function

        Private Function MoveRow(ByVal pnStep As Integer) As Boolean
            Dim loRows As List(Of GridViewRowInfo) = _oGrid.NavigableRows()
            If loRows.Count = 0 Then Return False
            Dim lnIndex As Integer = loRows.IndexOf(_oGrid.CurrentRow)
            Dim lnNew As Integer = If(lnIndex < 0, 0, lnIndex + pnStep)
            If lnNew < 0 OrElse lnNew >= loRows.Count OrElse lnNew = lnIndex Then Return False
            Return [Select](loRows(lnNew), Nothing)
        End Function

        Private Function MoveColumn(ByVal pnStep As Integer) As Boolean
            Dim loColumns As List(Of GridViewColumn) = _oGrid.VisibleColumns()
            If loColumns.Count = 0 Then Return False
            Dim lnIndex As Integer = loColumns.IndexOf(_oGrid.CurrentColumn)
            Dim lnNew As Integer = lnIndex + pnStep
            If lnNew < 0 OrElse lnNew >= loColumns.Count Then Return False
            _oGrid.CurrentColumn = loColumns(lnNew)
            Return True
        End Function
    End Class

End Namespace
