' Stand-in for Telerik UI for WinForms (not the real product): RadChartView with its area, axes
' and series (Telerik.WinControls.UI, Telerik.Charting), written from their callers in src/.
' Bound to a RadPivotGrid it takes its series from the grid and draws them as plain bars.
Imports Telerik.Charting

Namespace Global.Telerik.Charting

    Public Enum ChartSeriesCombineMode
        Cluster
        Stack
    End Enum

    Public Enum AxisPlotMode
        BetweenTicks
        OnTicksPadded
    End Enum

    Public Enum AxisType
        First
        Second
    End Enum

    Public Enum AxisLabelFitMode
        None
        MultiLine
    End Enum

    ''' <summary>A value of a series at a category.</summary>
    Friend Class CategoricalDataPoint
        Public Sub New()
        End Sub
        Public Sub New(ByVal pnValue As Double?, ByVal poCategory As Object)
            Value = pnValue
            Category = poCategory
        End Sub
        Public Property Value As Double?
        Public Property Category As Object
    End Class

End Namespace

Namespace Global.Telerik.WinControls.UI

    Public Enum LegendPosition
        Right
    End Enum

    Public Class ChartSeries
        Inherits Telerik.WinControls.RadElement
        Friend ReadOnly Property DataPoints As New List(Of CategoricalDataPoint)
    End Class

    Public Class CartesianSeries
        Inherits ChartSeries
        Public Property CombineMode As ChartSeriesCombineMode = ChartSeriesCombineMode.Cluster
    End Class

    Friend Class BarSeries
        Inherits CartesianSeries
    End Class

    Friend Class LineSeries
        Inherits CartesianSeries
    End Class

    Public Class CartesianAxis
        Inherits Telerik.WinControls.RadElement
        Public Property AxisType As AxisType = AxisType.First
        Public Property LabelFitMode As AxisLabelFitMode
    End Class

    Public Class LinearAxis
        Inherits CartesianAxis
    End Class

    Public Class CategoricalAxis
        Inherits CartesianAxis
        Public Property PlotMode As AxisPlotMode = AxisPlotMode.BetweenTicks
    End Class

    ''' <summary>The plot area of a chart with its axes.</summary>
    Public Class CartesianArea
        Public ReadOnly Property Axes As New List(Of CartesianAxis)
    End Class

    Public Class ChartLegendElement
        Inherits Telerik.WinControls.RadElement
        Public Property Alignment As ContentAlignment = ContentAlignment.MiddleCenter
    End Class

    Public Class RadChartElement
        Inherits Telerik.WinControls.RadElement
        Public Property LegendPosition As LegendPosition = LegendPosition.Right
        Public ReadOnly Property LegendElement As New ChartLegendElement
    End Class

    ''' <summary>
    ''' A chart. DataSource set to a RadPivotGrid takes the series from the grid's chart data
    ''' provider, again on each of its updates.
    ''' </summary>
    Public Class RadChartView
        Inherits Telerik.WinControls.RadControl

        Private _oArea As New CartesianArea
        Private _oDataSource As Object
        Private _oProvider As PivotGridChartDataProvider

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property Series As New List(Of ChartSeries)
        Public ReadOnly Property ChartElement As New RadChartElement
        Public Property LegendTitle As String
        Public Property ShowLegend As Boolean
        Public Property ShowGrid As Boolean

        Public Property AreaDesign As CartesianArea
            Get
                Return _oArea
            End Get
            Set(value As CartesianArea)
                _oArea = If(value, New CartesianArea)
            End Set
        End Property

        Public ReadOnly Property Area As CartesianArea
            Get
                Return _oArea
            End Get
        End Property

        Public ReadOnly Property Axes As List(Of CartesianAxis)
            Get
                Return _oArea.Axes
            End Get
        End Property

        Public Property DataSource As Object
            Get
                Return _oDataSource
            End Get
            Set(value As Object)
                If _oProvider IsNot Nothing Then RemoveHandler _oProvider.SeriesChanged, AddressOf Provider_SeriesChanged
                _oProvider = Nothing
                _oDataSource = value
                Dim loGrid = TryCast(value, RadPivotGrid)
                If loGrid IsNot Nothing Then
                    _oProvider = loGrid.ChartDataProvider
                    AddHandler _oProvider.SeriesChanged, AddressOf Provider_SeriesChanged
                    _oProvider.Update()
                ElseIf value Is Nothing Then
                    Series.Clear()
                    Invalidate()
                End If
            End Set
        End Property

        Private Sub Provider_SeriesChanged(sender As Object, e As EventArgs)
            Series.Clear()
            For Each loData In _oProvider.GetSeries()
                Dim loSeries As CartesianSeries = If(_oProvider.GeneratedSeriesType = GeneratedSeriesType.Bar, New BarSeries, CType(New LineSeries, CartesianSeries))
                loSeries.Name = loData.Name
                For i = 0 To loData.Categories.Count - 1
                    loSeries.DataPoints.Add(New CategoricalDataPoint(loData.Values(i), loData.Categories(i)))
                Next
                Series.Add(loSeries)
            Next
            Invalidate()
        End Sub

        ''' <summary>Draws the series as bars, side by side or stacked, with the legend at the right.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.Clear(BackColor)
            If Series.Count = 0 Then Return
            Dim loPalette = {Color.SteelBlue, Color.DarkOrange, Color.SeaGreen, Color.IndianRed, Color.MediumPurple, Color.Goldenrod}
            Dim loCategories = Series.SelectMany(Function(s) s.DataPoints).Select(Function(p) Convert.ToString(p.Category)).Distinct().ToList()
            If loCategories.Count = 0 Then Return
            Dim llStack = Series.OfType(Of CartesianSeries).Any(Function(s) s.CombineMode = ChartSeriesCombineMode.Stack)
            Dim lnMax As Double = 0
            For Each lcCategory In loCategories
                Dim loValues = Series.Select(Function(s) s.DataPoints.Where(Function(p) Convert.ToString(p.Category) = lcCategory).Select(Function(p) Math.Max(0, p.Value.GetValueOrDefault())).Sum())
                lnMax = Math.Max(lnMax, If(llStack, loValues.Sum(), loValues.Max()))
            Next
            If lnMax <= 0 Then lnMax = 1

            Dim lnLegend = If(ShowLegend, Math.Min(150, Width \ 4), 0)
            Dim loPlot As New Rectangle(30, 10, Math.Max(1, Width - 40 - lnLegend), Math.Max(1, Height - 40))
            g.DrawRectangle(Pens.Gray, loPlot)
            Dim lnSlot = loPlot.Width / loCategories.Count
            For c = 0 To loCategories.Count - 1
                Dim lcCategory = loCategories(c)
                Dim lnBase As Double = 0
                For s = 0 To Series.Count - 1
                    Dim lnValue = Series(s).DataPoints.Where(Function(p) Convert.ToString(p.Category) = lcCategory).Select(Function(p) Math.Max(0, p.Value.GetValueOrDefault())).Sum()
                    Dim lnHeight = CSng(loPlot.Height * lnValue / lnMax)
                    Using loBrush As New SolidBrush(loPalette(s Mod loPalette.Length))
                        If llStack Then
                            Dim lnTop = CSng(loPlot.Bottom - loPlot.Height * (lnBase + lnValue) / lnMax)
                            g.FillRectangle(loBrush, CSng(loPlot.Left + c * lnSlot + lnSlot * 0.2), lnTop, CSng(lnSlot * 0.6), lnHeight)
                            lnBase += lnValue
                        Else
                            Dim lnWidth = CSng(lnSlot * 0.8 / Series.Count)
                            g.FillRectangle(loBrush, CSng(loPlot.Left + c * lnSlot + lnSlot * 0.1 + s * lnWidth), loPlot.Bottom - lnHeight, lnWidth, lnHeight)
                        End If
                    End Using
                Next
                g.DrawString(lcCategory, Font, Brushes.Black, CSng(loPlot.Left + c * lnSlot), loPlot.Bottom + 4)
            Next
            If ShowLegend Then
                For s = 0 To Series.Count - 1
                    Using loBrush As New SolidBrush(loPalette(s Mod loPalette.Length))
                        g.FillRectangle(loBrush, loPlot.Right + 10, 10 + s * 18, 12, 12)
                    End Using
                    g.DrawString(Series(s).Name, Font, Brushes.Black, loPlot.Right + 26, 8 + s * 18)
                Next
            End If
        End Sub
    End Class

End Namespace
