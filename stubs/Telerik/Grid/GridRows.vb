' Stand-in for Telerik UI for WinForms (not the real product): grid rows, cells and their
' collections, written from their callers in src/.
Imports System.ComponentModel
Imports System.Reflection

Namespace Telerik.WinControls.UI

    ''' <summary>
    ''' A row of a template. A bound row reads and writes its cells through DataBoundItem (the live
    ''' list item); an unbound row, and any column without a bound field, keeps its own values.
    ''' </summary>
    Public Class GridViewRowInfo
        Private ReadOnly _oValues As New Dictionary(Of GridViewColumn, Object)
        Private ReadOnly _oCells As New Dictionary(Of GridViewColumn, GridViewCellInfo)
        Private _oCellCollection As GridViewCellInfoCollection
        Private _lSelected As Boolean
        Friend _oDataBoundItem As Object

        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            ViewTemplate = poTemplate
        End Sub

        Friend ReadOnly Property ViewTemplate As GridViewTemplate

        Public ReadOnly Property DataBoundItem As Object
            Get
                Return _oDataBoundItem
            End Get
        End Property

        Public Property Tag As Object
        Public Property ErrorText As String = ""

        Public ReadOnly Property Cells As GridViewCellInfoCollection
            Get
                If _oCellCollection Is Nothing Then _oCellCollection = New GridViewCellInfoCollection(Me)
                Return _oCellCollection
            End Get
        End Property

        ''' <summary>Position in the template's Rows, -1 for the new row and detached rows.</summary>
        Public Overridable ReadOnly Property Index As Integer
            Get
                If ViewTemplate Is Nothing Then Return -1
                Return ViewTemplate.Rows.IndexOf(Me)
            End Get
        End Property

        Friend ReadOnly Property Grid As RadGridView
            Get
                If ViewTemplate Is Nothing Then Return Nothing
                Return ViewTemplate.Grid
            End Get
        End Property

        Public Property IsSelected As Boolean
            Get
                Return _lSelected
            End Get
            Set(value As Boolean)
                _lSelected = value
                InvalidateRow()
            End Set
        End Property

        Public Property IsCurrent As Boolean
            Get
                Dim loGrid As RadGridView = Grid
                Return loGrid IsNot Nothing AndAlso loGrid.CurrentRow Is Me
            End Get
            Set(value As Boolean)
                Dim loGrid As RadGridView = Grid
                If value AndAlso loGrid IsNot Nothing Then loGrid.CurrentRow = Me
            End Set
        End Property

        ''' <summary>The element type that shows this row.</summary>
        Public Overridable ReadOnly Property RowElementType As Type
            Get
                Return GetType(GridDataRowElement)
            End Get
        End Property

        Public Sub InvalidateRow()
            Dim loGrid As RadGridView = Grid
            If loGrid IsNot Nothing Then loGrid.Invalidate()
        End Sub

        Friend Function GetCell(ByVal poColumn As GridViewColumn) As GridViewCellInfo
            Dim loCell As GridViewCellInfo = Nothing
            If Not _oCells.TryGetValue(poColumn, loCell) Then
                loCell = New GridViewCellInfo(Me, poColumn)
                _oCells(poColumn) = loCell
            End If
            Return loCell
        End Function

        ''' <summary>The property of the bound item that the column shows, Nothing when none.</summary>
        Friend Function GetBoundProperty(ByVal poColumn As GridViewColumn) As PropertyDescriptor
            If _oDataBoundItem Is Nothing OrElse String.IsNullOrEmpty(poColumn.FieldName) Then Return Nothing
            Return TypeDescriptor.GetProperties(_oDataBoundItem).Find(poColumn.FieldName, True)
        End Function

        Friend Overridable Function GetValue(ByVal poColumn As GridViewColumn) As Object
            Dim loProp As PropertyDescriptor = GetBoundProperty(poColumn)
            If loProp IsNot Nothing Then Return loProp.GetValue(_oDataBoundItem)
            Dim loValue As Object = Nothing
            _oValues.TryGetValue(poColumn, loValue)
            Return loValue
        End Function

        Friend Overridable Sub SetValue(ByVal poColumn As GridViewColumn, ByVal poValue As Object)
            Dim loProp As PropertyDescriptor = GetBoundProperty(poColumn)
            If loProp IsNot Nothing Then
                If poValue Is Nothing AndAlso loProp.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(loProp.PropertyType) Is Nothing Then
                    poValue = Activator.CreateInstance(loProp.PropertyType)
                End If
                loProp.SetValue(_oDataBoundItem, ConvertTo(loProp.PropertyType, poValue))
            Else
                Dim loGrid As RadGridView = Grid
                Dim loType As Type = If(loGrid Is Nothing, Nothing, loGrid.FieldType(poColumn))
                _oValues(poColumn) = If(loType Is Nothing, poValue, ConvertTo(loType, poValue))
            End If
        End Sub

        ''' <summary>The value as the type of a field (text typed for a number becomes the number).</summary>
        Friend Shared Function ConvertTo(ByVal poType As Type, ByVal poValue As Object) As Object
            If poValue Is Nothing OrElse poValue Is DBNull.Value Then Return poValue
            Dim loType As Type = If(Nullable.GetUnderlyingType(poType), poType)
            If loType.IsInstanceOfType(poValue) OrElse Not TypeOf poValue Is IConvertible Then Return poValue
            If TypeOf poValue Is String AndAlso String.IsNullOrWhiteSpace(CStr(poValue)) AndAlso loType IsNot GetType(String) Then Return Nothing
            Return Convert.ChangeType(poValue, loType, Globalization.CultureInfo.CurrentCulture)
        End Function

        Friend Sub ClearValues()
            _oValues.Clear()
            _oCells.Clear()
            Tag = Nothing
            ErrorText = ""
        End Sub
    End Class

    Public Class GridViewDataRowInfo
        Inherits GridViewRowInfo
        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            MyBase.New(poTemplate)
        End Sub
    End Class

    ''' <summary>A data row of a template that has child templates (its children are shown under it).</summary>
    Public Class GridViewHierarchyRowInfo
        Inherits GridViewDataRowInfo
        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            MyBase.New(poTemplate)
        End Sub
    End Class

    Public Class GridViewSummaryRowInfo
        Inherits GridViewRowInfo
        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            MyBase.New(poTemplate)
        End Sub
    End Class

    ''' <summary>
    ''' The row where the user types a new record. Its values are kept until the row is left; then
    ''' the grid adds an item to the data source from them (see RadGridView).
    ''' </summary>
    Public Class GridViewNewRowInfo
        Inherits GridViewRowInfo

        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            MyBase.New(poTemplate)
        End Sub

        ''' <summary>When set (by UserAddedRow handlers), the row just added becomes current.</summary>
        Private Property MoveToLastRow As Boolean

        Friend Function TakeMoveToLastRow() As Boolean
            Dim llResult As Boolean = MoveToLastRow
            MoveToLastRow = False
            Return llResult
        End Function

        ''' <summary>True once a cell of the pending row got a value.</summary>
        Friend Property IsModified As Boolean

        ''' <summary>True once the pending row started (DefaultValuesNeeded raised).</summary>
        Friend Property IsStarted As Boolean

        Public Overrides ReadOnly Property Index As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overrides ReadOnly Property RowElementType As Type
            Get
                Return GetType(GridNewRowElement)
            End Get
        End Property

        ''' <summary>Drops the pending values: the add is given up.</summary>
        Public Sub CancelAddNewRow()
            Dim loGrid As RadGridView = Grid
            If loGrid IsNot Nothing AndAlso loGrid.IsInEditMode AndAlso loGrid.CurrentRow Is Me Then loGrid.CancelEdit()
            ClearValues()
            IsModified = False
            IsStarted = False
            InvalidateRow()
        End Sub
    End Class

    ''' <summary>A cell: one column of one row.</summary>
    Public Class GridViewCellInfo
        Friend Sub New(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn)
            RowInfo = poRow
            ColumnInfo = poColumn
        End Sub

        Friend ReadOnly Property RowInfo As GridViewRowInfo
        Public ReadOnly Property ColumnInfo As GridViewColumn
        Public Property Tag As Object
        Public Property [ReadOnly] As Boolean

        ''' <summary>The cell value; setting it writes the bound item and raises CellValueChanged.</summary>
        Public Property Value As Object
            Get
                Return RowInfo.GetValue(ColumnInfo)
            End Get
            Set(value As Object)
                Dim loGrid As RadGridView = RowInfo.Grid
                If loGrid IsNot Nothing Then
                    loGrid.SetCellValue(RowInfo, ColumnInfo, value)
                Else
                    RowInfo.SetValue(ColumnInfo, value)
                End If
            End Set
        End Property

        ''' <summary>Makes the cell current and opens its editor.</summary>
        Public Function BeginEdit() As Boolean
            Dim loGrid As RadGridView = RowInfo.Grid
            If loGrid Is Nothing Then Return False
            loGrid.CurrentRow = RowInfo
            If loGrid.CurrentRow IsNot RowInfo Then Return False
            loGrid.CurrentColumn = ColumnInfo
            Return loGrid.BeginEdit()
        End Function
    End Class

    ''' <summary>The cells of a row, in the order of the template's columns.</summary>
    Public Class GridViewCellInfoCollection
        Implements IEnumerable(Of GridViewCellInfo)

        Private ReadOnly _oRow As GridViewRowInfo

        Friend Sub New(ByVal poRow As GridViewRowInfo)
            _oRow = poRow
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _oRow.ViewTemplate.Columns.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pnIndex As Integer) As GridViewCellInfo
            Get
                Return _oRow.GetCell(_oRow.ViewTemplate.Columns(pnIndex))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pcColumnName As String) As GridViewCellInfo
            Get
                Dim loColumn As GridViewColumn = _oRow.ViewTemplate.Columns(pcColumnName)
                If loColumn Is Nothing Then Throw New ArgumentException("There is no column named " & pcColumnName & ".")
                Return _oRow.GetCell(loColumn)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of GridViewCellInfo) Implements IEnumerable(Of GridViewCellInfo).GetEnumerator
            Dim loCells As New List(Of GridViewCellInfo)
            For Each loColumn As GridViewColumn In _oRow.ViewTemplate.Columns
                loCells.Add(_oRow.GetCell(loColumn))
            Next
            Return loCells.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The data rows of a template. Bound grids fill it from the data source; unbound grids add
    ''' rows of values. Remove and AddNew act as the user's delete and add.
    ''' </summary>
    Public Class GridViewRowCollection
        Implements IEnumerable(Of GridViewRowInfo)

        Private ReadOnly _oOwner As GridViewTemplate
        Friend ReadOnly Items As New List(Of GridViewRowInfo)

        Friend Sub New(ByVal poOwner As GridViewTemplate)
            _oOwner = poOwner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pnIndex As Integer) As GridViewRowInfo
            Get
                Return Items(pnIndex)
            End Get
        End Property

        Public Function IndexOf(ByVal poRow As GridViewRowInfo) As Integer
            Return Items.IndexOf(poRow)
        End Function

        Friend Function Contains(ByVal poRow As GridViewRowInfo) As Boolean
            Return Items.Contains(poRow)
        End Function

        Private ReadOnly Property Grid As RadGridView
            Get
                Return _oOwner.Grid
            End Get
        End Property

        ''' <summary>Adds an unbound row with the values in column order.</summary>
        Public Function Add(ByVal ParamArray paValues As Object()) As GridViewRowInfo
            Dim loRow As New GridViewDataRowInfo(_oOwner)
            Items.Add(loRow)
            If paValues IsNot Nothing Then
                For i As Integer = 0 To Math.Min(paValues.Length, _oOwner.Columns.Count) - 1
                    loRow.SetValue(_oOwner.Columns(i), paValues(i))
                Next
            End If
            If Grid IsNot Nothing Then Grid.OnUnboundRowsChanged()
            Return loRow
        End Function

        ''' <summary>Removes the rows of an unbound grid (bound grids are emptied through their source).</summary>
        Public Sub Clear()
            Items.Clear()
            If Grid IsNot Nothing Then Grid.OnUnboundRowsChanged()
        End Sub

        ''' <summary>The user's delete: UserDeletingRow (cancellable), removal, UserDeletedRow.</summary>
        Public Function Remove(ByVal poRow As GridViewRowInfo) As Boolean
            If Grid IsNot Nothing Then Return Grid.DeleteRow(poRow)
            Return Items.Remove(poRow)
        End Function

        ''' <summary>The user's add: the new row becomes current, ready for typing.</summary>
        Public Function AddNew() As GridViewRowInfo
            If Grid Is Nothing Then Return Nothing
            Return Grid.StartNewRow()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of GridViewRowInfo) Implements IEnumerable(Of GridViewRowInfo).GetEnumerator
            Return New List(Of GridViewRowInfo)(Items).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
