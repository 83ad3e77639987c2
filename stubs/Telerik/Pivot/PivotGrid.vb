' Stand-in for Telerik UI for WinForms (not the real product): RadPivotGrid, its field list,
' its chart data provider and its layout, written from their callers in src/. The grid computes
' the aggregates of its provider's data and shows them in a plain read-only table.
Imports System.IO
Imports System.Globalization
Imports Telerik.Pivot.Core
Imports Telerik.WinControls.Localization

Namespace Global.Telerik.WinControls.UI

    Public Enum TotalsPos
        None
        First
        Last
    End Enum

    Public Enum PivotLayout
        Tabular
        Compact
    End Enum

    Public Enum GeneratedSeriesType
        Bar
        Line
    End Enum

    ''' <summary>What the grid shows: header texts and rows of cell values.</summary>
    Friend Class PivotShownData
        Public ReadOnly Property Headers As New List(Of String)
        Public ReadOnly Property Rows As New List(Of Object())
        ''' <summary>The number of leading label columns.</summary>
        Public Property LabelColumns As Integer
    End Class

    ''' <summary>One series for the chart: a name and a value per category.</summary>
    Friend Class PivotChartSeriesData
        Public Property Name As String
        Public ReadOnly Property Categories As New List(Of String)
        Public ReadOnly Property Values As New List(Of Double?)
    End Class

    ''' <summary>The aggregates of a provider's data by row key and column key.</summary>
    Friend Class PivotComputation
        Private Const C_Sep As Char = ChrW(31)
        Private ReadOnly _oProvider As LocalDataSourceProvider
        Private ReadOnly _oItems As List(Of Object)
        ' The row and column key text of each item, in item order.
        Private ReadOnly _oItemRowKeys As String()
        Private ReadOnly _oItemColumnKeys As String()
        Public ReadOnly Property RowFields As List(Of PropertyGroupDescription)
        Public ReadOnly Property ColumnFields As List(Of PropertyGroupDescription)
        Public ReadOnly Property Aggregates As List(Of PropertyAggregateDescription)
        Public ReadOnly Property RowKeys As List(Of Object())
        Public ReadOnly Property ColumnKeys As List(Of Object())

        Public Sub New(ByVal poProvider As LocalDataSourceProvider)
            _oProvider = poProvider
            _oItems = If(poProvider Is Nothing, New List(Of Object), poProvider.GetItems())
            RowFields = If(poProvider Is Nothing, New List(Of PropertyGroupDescription), poProvider.RowGroupDescriptions.ToList())
            ColumnFields = If(poProvider Is Nothing, New List(Of PropertyGroupDescription), poProvider.ColumnGroupDescriptions.ToList())
            Aggregates = If(poProvider Is Nothing, New List(Of PropertyAggregateDescription), poProvider.AggregateDescriptions.ToList())
            RowKeys = DistinctKeys(RowFields)
            ColumnKeys = DistinctKeys(ColumnFields)
            _oItemRowKeys = _oItems.Select(Function(i) KeyText(KeyOf(i, RowFields))).ToArray()
            _oItemColumnKeys = _oItems.Select(Function(i) KeyText(KeyOf(i, ColumnFields))).ToArray()
        End Sub

        Private Function KeyOf(ByVal poItem As Object, ByVal poFields As List(Of PropertyGroupDescription)) As Object()
            Return poFields.Select(Function(f) _oProvider.GetValue(poItem, f.PropertyName)).ToArray()
        End Function

        Private Shared Function KeyText(ByVal poKey As Object()) As String
            Return String.Join(C_Sep, poKey.Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture)))
        End Function

        Private Function DistinctKeys(ByVal poFields As List(Of PropertyGroupDescription)) As List(Of Object())
            Dim loKeys As New List(Of Object())
            Dim loSeen As New HashSet(Of String)
            For Each loItem In _oItems
                Dim loKey = KeyOf(loItem, poFields)
                If loSeen.Add(KeyText(loKey)) Then loKeys.Add(loKey)
            Next
            If loKeys.Count = 0 Then loKeys.Add(New Object() {})
            loKeys.Sort(AddressOf CompareKeys)
            Return loKeys
        End Function

        Private Shared Function CompareKeys(ByVal poA As Object(), ByVal poB As Object()) As Integer
            For i = 0 To Math.Min(poA.Length, poB.Length) - 1
                Dim lnResult As Integer
                If poA(i) IsNot Nothing AndAlso poB(i) IsNot Nothing AndAlso poA(i).GetType() Is poB(i).GetType() AndAlso TypeOf poA(i) Is IComparable Then
                    lnResult = DirectCast(poA(i), IComparable).CompareTo(poB(i))
                Else
                    lnResult = String.Compare(Convert.ToString(poA(i)), Convert.ToString(poB(i)), StringComparison.CurrentCulture)
                End If
                If lnResult <> 0 Then Return lnResult
            Next
            Return poA.Length.CompareTo(poB.Length)
        End Function

        Public Shared Function Label(ByVal poKey As Object()) As String
            Return String.Join(" / ", poKey.Select(Function(v) Convert.ToString(v)))
        End Function

        ''' <summary>The aggregate over the items of a row key and a column key (Nothing = all).</summary>
        Public Function Value(ByVal poRowKey As Object(), ByVal poColumnKey As Object(), ByVal poAggregate As PropertyAggregateDescription) As Object
            Dim lcRow = If(poRowKey Is Nothing, Nothing, KeyText(poRowKey))
            Dim lcColumn = If(poColumnKey Is Nothing, Nothing, KeyText(poColumnKey))
            Dim loValues = Enumerable.Range(0, _oItems.Count) _
                .Where(Function(n) (lcRow Is Nothing OrElse _oItemRowKeys(n) = lcRow) AndAlso (lcColumn Is Nothing OrElse _oItemColumnKeys(n) = lcColumn)) _
                .Select(Function(n) _oProvider.GetValue(_oItems(n), poAggregate.PropertyName))
            Return poAggregate.Aggregate(loValues)
        End Function
    End Class

    ''' <summary>
    ''' The pivot grid. DataProvider holds the data and the field layout; the grid shows the
    ''' aggregates by row and column with grand totals where the totals positions say.
    ''' </summary>
    Public Class RadPivotGrid
        Inherits Telerik.WinControls.RadControl

        Private ReadOnly _oView As New DataGridView
        Private _oProvider As LocalDataSourceProvider
        Private _lLoading As Boolean
        Private _eRowGrandTotals As TotalsPos = TotalsPos.Last
        Private _eColumnGrandTotals As TotalsPos = TotalsPos.Last
        Private _eRowHeadersLayout As PivotLayout = PivotLayout.Tabular

        Public Sub New()
            With _oView
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .RowHeadersVisible = False
            End With
            HostControl(_oView)
            PivotGridElement = New RadPivotGridElement(Me)
            ChartDataProvider = New PivotGridChartDataProvider(Me)
        End Sub

        Public ReadOnly Property PivotGridElement As RadPivotGridElement
        Public ReadOnly Property ChartDataProvider As PivotGridChartDataProvider

        Friend ReadOnly Property View As DataGridView
            Get
                Return _oView
            End Get
        End Property

        Public Property DataProvider As LocalDataSourceProvider
            Get
                Return _oProvider
            End Get
            Set(value As LocalDataSourceProvider)
                If _oProvider IsNot Nothing Then RemoveHandler _oProvider.Changed, AddressOf Provider_Changed
                _oProvider = value
                If _oProvider IsNot Nothing Then AddHandler _oProvider.Changed, AddressOf Provider_Changed
                UpdateView()
            End Set
        End Property

        Public Property RowGrandTotalsPosition As TotalsPos
            Get
                Return _eRowGrandTotals
            End Get
            Set(value As TotalsPos)
                _eRowGrandTotals = value
                UpdateView()
            End Set
        End Property

        Public Property ColumnGrandTotalsPosition As TotalsPos
            Get
                Return _eColumnGrandTotals
            End Get
            Set(value As TotalsPos)
                _eColumnGrandTotals = value
                UpdateView()
            End Set
        End Property

        ''' <summary>Kept; this stand-in shows grand totals only.</summary>
        Public Property RowsSubTotalsPosition As TotalsPos = TotalsPos.Last
        Public Property ColumnsSubTotalsPosition As TotalsPos = TotalsPos.Last

        ''' <summary>Compact puts the row labels in one column, Tabular one column per field.</summary>
        Public Property RowHeadersLayout As PivotLayout
            Get
                Return _eRowHeadersLayout
            End Get
            Set(value As PivotLayout)
                _eRowHeadersLayout = value
                UpdateView()
            End Set
        End Property

        Public Property ColumnHeadersLayout As PivotLayout = PivotLayout.Tabular

        Private Sub Provider_Changed(sender As Object, e As EventArgs)
            If Not _lLoading Then UpdateView()
        End Sub

        ''' <summary>The current provider's text for the id; the default text when it gives none.</summary>
        Friend Shared Function GetText(ByVal pcId As String) As String
            Dim lcText = LocalizationProvider(Of PivotGridLocalizationProvider).CurrentProvider.GetLocalizedString(pcId)
            If String.IsNullOrEmpty(lcText) Then lcText = New PivotGridLocalizationProvider().GetLocalizedString(pcId)
            Return lcText
        End Function

        Friend Shared Function AggregateName(ByVal poAggregate As PropertyAggregateDescription) As String
            If Not String.IsNullOrEmpty(poAggregate.CustomName) Then Return poAggregate.CustomName
            Return String.Format(GetText(PivotStringId.AggregateNameFormat), GetText(poAggregate.AggregateFunction.ToString()), poAggregate.PropertyName)
        End Function

#Region "Shown data"
        ''' <summary>The header texts and rows the grid shows, grand totals included.</summary>
        Friend Function GetShownData() As PivotShownData
            Dim loCalc As New PivotComputation(_oProvider)
            Dim loData As New PivotShownData
            Dim llCompact = _eRowHeadersLayout = PivotLayout.Compact OrElse loCalc.RowFields.Count = 0
            Dim lcGrandTotal = GetText(PivotStringId.GrandTotal)

            ' Label columns.
            If llCompact Then
                loData.Headers.Add(String.Join(" / ", loCalc.RowFields.Select(Function(f) f.DisplayName)))
            Else
                loData.Headers.AddRange(loCalc.RowFields.Select(Function(f) f.DisplayName))
            End If
            loData.LabelColumns = loData.Headers.Count

            ' Value columns: each column key (Nothing = its grand total) by each aggregate.
            Dim loColumns As New List(Of Object())
            loColumns.AddRange(loCalc.ColumnKeys)
            If loCalc.ColumnFields.Count > 0 Then
                If _eColumnGrandTotals = TotalsPos.First Then loColumns.Insert(0, Nothing)
                If _eColumnGrandTotals = TotalsPos.Last Then loColumns.Add(Nothing)
            End If
            For Each loColumn In loColumns
                For Each loAggregate In loCalc.Aggregates
                    Dim lcColumn = If(loColumn Is Nothing, lcGrandTotal, PivotComputation.Label(loColumn))
                    If lcColumn = "" Then
                        loData.Headers.Add(AggregateName(loAggregate))
                    ElseIf loCalc.Aggregates.Count = 1 Then
                        loData.Headers.Add(lcColumn)
                    Else
                        loData.Headers.Add(lcColumn & " - " & AggregateName(loAggregate))
                    End If
                Next
            Next

            ' Rows: each row key (Nothing = the grand total row).
            Dim loRows As New List(Of Object())
            loRows.AddRange(loCalc.RowKeys)
            If loCalc.RowFields.Count > 0 Then
                If _eRowGrandTotals = TotalsPos.First Then loRows.Insert(0, Nothing)
                If _eRowGrandTotals = TotalsPos.Last Then loRows.Add(Nothing)
            End If
            For Each loRow In loRows
                Dim loCells As New List(Of Object)
                If loRow Is Nothing Then
                    loCells.Add(lcGrandTotal)
                    Do While loCells.Count < loData.LabelColumns
                        loCells.Add("")
                    Loop
                ElseIf llCompact Then
                    loCells.Add(PivotComputation.Label(loRow))
                Else
                    loCells.AddRange(loRow)
                End If
                For Each loColumn In loColumns
                    For Each loAggregate In loCalc.Aggregates
                        loCells.Add(loCalc.Value(loRow, loColumn, loAggregate))
                    Next
                Next
                loData.Rows.Add(loCells.ToArray())
            Next
            Return loData
        End Function

        ''' <summary>The series for a chart bound to this grid, as the chart data provider asks.</summary>
        Friend Function GetChartSeries(ByVal poOptions As PivotGridChartDataProvider) As List(Of PivotChartSeriesData)
            Dim loCalc As New PivotComputation(_oProvider)
            Dim loResult As New List(Of PivotChartSeriesData)
            If loCalc.Aggregates.Count = 0 Then Return loResult
            Dim loAggregate = loCalc.Aggregates(0)
            Dim llByRows = poOptions.SeriesAxis = PivotAxis.Rows

            Dim loSeriesKeys As New List(Of Object())(If(llByRows, loCalc.RowKeys, loCalc.ColumnKeys))
            Dim loCategoryKeys As New List(Of Object())(If(llByRows, loCalc.ColumnKeys, loCalc.RowKeys))
            If If(llByRows, poOptions.IncludeRowGrandTotals, poOptions.IncludeColumnGrandTotals) Then loSeriesKeys.Add(Nothing)
            If If(llByRows, poOptions.IncludeColumnGrandTotals, poOptions.IncludeRowGrandTotals) Then loCategoryKeys.Add(Nothing)

            For Each loSeriesKey In loSeriesKeys
                Dim loSeries As New PivotChartSeriesData With {.Name = If(loSeriesKey Is Nothing, GetText(PivotStringId.GrandTotal), PivotComputation.Label(loSeriesKey))}
                If loSeries.Name = "" Then loSeries.Name = AggregateName(loAggregate)
                For Each loCategoryKey In loCategoryKeys
                    Dim lcCategory = If(loCategoryKey Is Nothing, GetText(PivotStringId.GrandTotal), PivotComputation.Label(loCategoryKey))
                    Dim loValue = If(llByRows, loCalc.Value(loSeriesKey, loCategoryKey, loAggregate), loCalc.Value(loCategoryKey, loSeriesKey, loAggregate))
                    loSeries.Categories.Add(lcCategory)
                    loSeries.Values.Add(If(loValue Is Nothing, CType(Nothing, Double?), Convert.ToDouble(loValue)))
                Next
                loResult.Add(loSeries)
            Next
            Return loResult
        End Function

        ''' <summary>Computes what the grid shows again and tells a bound chart.</summary>
        Friend Sub UpdateView()
            Dim loData = GetShownData()
            _oView.Rows.Clear()
            _oView.Columns.Clear()
            For i = 0 To loData.Headers.Count - 1
                _oView.Columns.Add("C" & i, loData.Headers(i))
            Next
            If _oView.Columns.Count > 0 Then
                For Each loRow In loData.Rows
                    _oView.Rows.Add(loRow)
                Next
            End If
            ChartDataProvider.Update()
        End Sub
#End Region

#Region "Layout"
        ''' <summary>Writes the field layout (rows, columns, aggregates, filters) as XML.</summary>
        Public Sub SaveLayout(ByVal poStream As Stream)
            Dim loProvider = If(_oProvider, New LocalDataSourceProvider)
            Dim loDoc As New XDocument(New XElement("PivotLayout",
                New XElement("Rows", loProvider.RowGroupDescriptions.Select(AddressOf FieldElement)),
                New XElement("Columns", loProvider.ColumnGroupDescriptions.Select(AddressOf FieldElement)),
                New XElement("Aggregates", loProvider.AggregateDescriptions.Select(Function(a) New XElement("Field",
                    New XAttribute("PropertyName", If(a.PropertyName, "")),
                    New XAttribute("CustomName", If(a.CustomName, "")),
                    New XAttribute("AggregateFunction", a.AggregateFunction.ToString())))),
                New XElement("Filters", loProvider.FilterDescriptions.Select(AddressOf FieldElement))))
            loDoc.Save(poStream)
        End Sub

        Private Shared Function FieldElement(ByVal poField As PropertyGroupDescription) As XElement
            Return New XElement("Field", New XAttribute("PropertyName", If(poField.PropertyName, "")), New XAttribute("CustomName", If(poField.CustomName, "")))
        End Function

        ''' <summary>Reads a layout written by SaveLayout and applies it to the provider.</summary>
        Public Sub LoadLayout(ByVal poStream As Stream)
            Dim loRoot = XDocument.Load(poStream).Root
            If _oProvider Is Nothing Then DataProvider = New LocalDataSourceProvider
            _lLoading = True
            Try
                With _oProvider
                    .RowGroupDescriptions.Clear()
                    .ColumnGroupDescriptions.Clear()
                    .AggregateDescriptions.Clear()
                    .FilterDescriptions.Clear()
                    For Each loField In loRoot.Elements("Rows").Elements("Field")
                        .RowGroupDescriptions.Add(New PropertyGroupDescription With {.PropertyName = loField.@PropertyName, .CustomName = loField.@CustomName})
                    Next
                    For Each loField In loRoot.Elements("Columns").Elements("Field")
                        .ColumnGroupDescriptions.Add(New PropertyGroupDescription With {.PropertyName = loField.@PropertyName, .CustomName = loField.@CustomName})
                    Next
                    For Each loField In loRoot.Elements("Aggregates").Elements("Field")
                        .AggregateDescriptions.Add(New PropertyAggregateDescription With {.PropertyName = loField.@PropertyName, .CustomName = loField.@CustomName,
                            .AggregateFunction = DirectCast([Enum].Parse(GetType(AggregateFunctions), loField.@AggregateFunction), AggregateFunctions)})
                    Next
                    For Each loField In loRoot.Elements("Filters").Elements("Field")
                        .FilterDescriptions.Add(New PropertyFilterDescription With {.PropertyName = loField.@PropertyName, .CustomName = loField.@CustomName})
                    Next
                End With
            Finally
                _lLoading = False
            End Try
            UpdateView()
        End Sub
#End Region
    End Class

    ''' <summary>The element of the pivot grid; reaches the best-fit helper.</summary>
    Public Class RadPivotGridElement
        Inherits Telerik.WinControls.RadElement
        Friend Sub New(ByVal poGrid As RadPivotGrid)
            BestFitHelper = New PivotGridBestFitHelper(poGrid)
        End Sub
        Public ReadOnly Property BestFitHelper As PivotGridBestFitHelper
    End Class

    Public Class PivotGridBestFitHelper
        Private ReadOnly _oGrid As RadPivotGrid
        Friend Sub New(ByVal poGrid As RadPivotGrid)
            _oGrid = poGrid
        End Sub

        Public Sub BestFitColumns()
            _oGrid.View.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        Public Sub BestFitRowHeaders()
            _oGrid.View.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        End Sub
    End Class

    ''' <summary>
    ''' Turns the grid's data into chart series (one per row, or per column) for a chart bound
    ''' to the grid; UpdateCompleted follows each rebuild.
    ''' </summary>
    Public Class PivotGridChartDataProvider
        Private ReadOnly _oGrid As RadPivotGrid

        Public Event UpdateCompleted As EventHandler
        Friend Event SeriesChanged As EventHandler

        Friend Sub New(ByVal poGrid As RadPivotGrid)
            _oGrid = poGrid
        End Sub

        Public Property IncludeColumnSubTotals As Boolean
        Public Property IncludeRowSubTotals As Boolean
        Public Property IncludeColumnGrandTotals As Boolean
        Public Property IncludeRowGrandTotals As Boolean
        Public Property GeneratedSeriesType As GeneratedSeriesType = GeneratedSeriesType.Bar
        Public Property SeriesAxis As PivotAxis = PivotAxis.Rows
        ''' <summary>Kept; this stand-in always charts the whole grid.</summary>
        Public Property SelectionOnly As Boolean
        ''' <summary>Kept; this stand-in updates at once.</summary>
        Public Property DelayUpdate As Boolean
        Public Property DelayAmount As Integer

        Friend Function GetSeries() As List(Of PivotChartSeriesData)
            Return _oGrid.GetChartSeries(Me)
        End Function

        Friend Sub Update()
            RaiseEvent SeriesChanged(Me, EventArgs.Empty)
            RaiseEvent UpdateCompleted(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' The field list of a pivot grid: shows the fields of the grid's data; its context menu puts
    ''' the chosen field on the rows, the columns, the values (sum) or the filters, or clears the layout.
    ''' </summary>
    Public Class RadPivotFieldList
        Inherits Telerik.WinControls.RadControl

        Private ReadOnly _oList As New ListBox
        Private _oGrid As RadPivotGrid

        Public Sub New()
            HostControl(_oList)
            Dim loMenu As New ContextMenuStrip
            loMenu.Items.Add("Rows", Nothing, Sub() AddField(New PropertyGroupDescription, Function(p) p.RowGroupDescriptions))
            loMenu.Items.Add("Columns", Nothing, Sub() AddField(New PropertyGroupDescription, Function(p) p.ColumnGroupDescriptions))
            loMenu.Items.Add("Values", Nothing, Sub() AddField(New PropertyAggregateDescription, Function(p) p.AggregateDescriptions))
            loMenu.Items.Add("Filters", Nothing, Sub() AddField(New PropertyFilterDescription, Function(p) p.FilterDescriptions))
            loMenu.Items.Add("Clear", Nothing, Sub() ClearLayout())
            _oList.ContextMenuStrip = loMenu
        End Sub

        Public Property AssociatedPivotGrid As RadPivotGrid
            Get
                Return _oGrid
            End Get
            Set(value As RadPivotGrid)
                _oGrid = value
                RefreshFields()
            End Set
        End Property

        Private Sub RefreshFields()
            _oList.Items.Clear()
            If _oGrid IsNot Nothing AndAlso _oGrid.DataProvider IsNot Nothing Then
                _oList.Items.AddRange(_oGrid.DataProvider.GetFieldNames().ToArray())
            End If
        End Sub

        ''' <summary>Puts the selected field, as poField, into the provider's collection.</summary>
        Private Sub AddField(Of T)(ByVal poField As T, ByVal poCollection As Func(Of LocalDataSourceProvider, ICollection(Of T)))
            If _oGrid Is Nothing OrElse _oGrid.DataProvider Is Nothing OrElse _oList.SelectedItem Is Nothing Then Return
            CObj(poField).PropertyName = CStr(_oList.SelectedItem)
            poCollection(_oGrid.DataProvider).Add(poField)
        End Sub

        Private Sub ClearLayout()
            If _oGrid Is Nothing OrElse _oGrid.DataProvider Is Nothing Then Return
            With _oGrid.DataProvider
                .RowGroupDescriptions.Clear()
                .ColumnGroupDescriptions.Clear()
                .AggregateDescriptions.Clear()
                .FilterDescriptions.Clear()
            End With
        End Sub

        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            RefreshFields()
            MyBase.OnVisibleChanged(e)
        End Sub
    End Class

End Namespace
