' Stand-in for Telerik UI for WinForms (not the real product): the pivot data provider and its
' field descriptions (Telerik.Pivot.Core), written from their callers in src/.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Global.Telerik.Pivot.Core

    Public Enum PivotAxis
        Rows
        Columns
    End Enum

    Friend Enum AggregateFunctions
        Sum
        Count
        Average
        Min
        Max
    End Enum

    ''' <summary>A field of the data placed on the rows, the columns or the filter area.</summary>
    Public Class PropertyGroupDescription
        Public Property PropertyName As String
        Friend Property CustomName As String

        Friend ReadOnly Property DisplayName As String
            Get
                If String.IsNullOrEmpty(CustomName) Then Return PropertyName
                Return CustomName
            End Get
        End Property
    End Class

    ''' <summary>A field of the filter area; this stand-in keeps the field but filters nothing.</summary>
    Friend Class PropertyFilterDescription
        Inherits PropertyGroupDescription
    End Class

    ''' <summary>A field whose values are aggregated into the cells.</summary>
    Public Class PropertyAggregateDescription
        Public Property PropertyName As String
        Friend Property CustomName As String
        Friend Property AggregateFunction As AggregateFunctions = AggregateFunctions.Sum

        ''' <summary>The aggregate of the given values (Nothing and DBNull left out; Count
        ''' counts the rest, the others take the numeric ones).</summary>
        Friend Function Aggregate(ByVal poValues As IEnumerable(Of Object)) As Object
            Dim loValues = poValues.Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
            If AggregateFunction = AggregateFunctions.Count Then Return loValues.Count
            loValues = loValues.Where(Function(v) IsNumeric(v)).ToList()
            If loValues.Count = 0 Then Return Nothing
            Select Case AggregateFunction
                Case AggregateFunctions.Min
                    Return loValues.Min(Function(v) Convert.ToDecimal(v))
                Case AggregateFunctions.Max
                    Return loValues.Max(Function(v) Convert.ToDecimal(v))
                Case AggregateFunctions.Average
                    Return loValues.Average(Function(v) Convert.ToDecimal(v))
                Case Else
                    Return loValues.Sum(Function(v) Convert.ToDecimal(v))
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Holds the data (ItemsSource: a DataTable, a list...) and the field layout of a pivot grid.
    ''' Any change raises Changed, on which the grid computes what it shows again.
    ''' </summary>
    Public Class LocalDataSourceProvider
        Private _oItemsSource As Object

        Friend Event Changed As EventHandler

        Public Sub New()
            AddHandler RowGroupDescriptions.CollectionChanged, AddressOf Descriptions_Changed
            AddHandler ColumnGroupDescriptions.CollectionChanged, AddressOf Descriptions_Changed
            AddHandler AggregateDescriptions.CollectionChanged, AddressOf Descriptions_Changed
            AddHandler FilterDescriptions.CollectionChanged, AddressOf Descriptions_Changed
        End Sub

        Public ReadOnly Property RowGroupDescriptions As New ObservableCollection(Of PropertyGroupDescription)
        Friend ReadOnly Property ColumnGroupDescriptions As New ObservableCollection(Of PropertyGroupDescription)
        Public ReadOnly Property AggregateDescriptions As New ObservableCollection(Of PropertyAggregateDescription)
        Friend ReadOnly Property FilterDescriptions As New ObservableCollection(Of PropertyFilterDescription)

        Public Property ItemsSource As Object
            Get
                Return _oItemsSource
            End Get
            Set(value As Object)
                _oItemsSource = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub Descriptions_Changed(sender As Object, e As EventArgs)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The names of the fields of the data's items.</summary>
        Friend Function GetFieldNames() As List(Of String)
            If _oItemsSource Is Nothing Then Return New List(Of String)
            Return ListBindingHelper.GetListItemProperties(_oItemsSource).Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).ToList()
        End Function

        ''' <summary>The items of the data (the rows of a DataTable, the elements of a list).</summary>
        Friend Function GetItems() As List(Of Object)
            Dim loResult As New List(Of Object)
            If _oItemsSource Is Nothing Then Return loResult
            Dim loList = TryCast(ListBindingHelper.GetList(_oItemsSource), IEnumerable)
            If loList Is Nothing Then Return loResult
            For Each loItem As Object In loList
                loResult.Add(loItem)
            Next
            Return loResult
        End Function

        Friend Function GetValue(ByVal poItem As Object, ByVal pcField As String) As Object
            If poItem Is Nothing OrElse String.IsNullOrEmpty(pcField) Then Return Nothing
            Dim loProperty As PropertyDescriptor = TypeDescriptor.GetProperties(poItem).Find(pcField, True)
            If loProperty Is Nothing Then Return Nothing
            Return loProperty.GetValue(poItem)
        End Function
    End Class

End Namespace
