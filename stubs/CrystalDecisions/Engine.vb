' Stand-in for Crystal Reports (not the real product): the report document of CrystalDecisions.CrystalReports.Engine.
Imports System.ComponentModel
Imports System.IO
Imports CrystalDecisions.Shared

Namespace Global.CrystalDecisions.CrystalReports.Engine

    ''' <summary>
    ''' A report: keeps the data sources, tables and subreports it is given, and writes them out.
    ''' </summary>
    Public Class ReportDocument
        Implements IDisposable

        Private ReadOnly _oClientDocument As CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument

        Public Sub New()
            Name = Me.GetType().Name
            _oClientDocument = New CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Subreports As New List(Of ReportDocument)
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property PrintOptions As New PrintOptions

        Public ReadOnly Property ReportClientDocument As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                Return _oClientDocument
            End Get
        End Property

        ''' <summary>
        ''' The data goes into the first table (one is added when the report has none).
        ''' </summary>
        Public Sub SetDataSource(ByVal poData As Object)
            If Database.Tables.Count = 0 Then Database.Tables.Add(New Table With {.Name = "Table"})
            Database.Tables(0).SetDataSource(poData)
        End Sub

        ' The data is kept as given, so there is nothing to fetch again.
        Public Sub Refresh()
        End Sub

        ''' <summary>
        ''' Writes the report's data: a PDF for PortableDocFormat, a text file otherwise.
        ''' </summary>
        Public Sub ExportToDisk(ByVal peFormat As ExportFormatType, ByVal pcFileName As String)
            If peFormat = ExportFormatType.PortableDocFormat Then
                PdfText.WritePdf(pcFileName, GetLines())
            Else
                File.WriteAllLines(pcFileName, GetLines())
            End If
        End Sub

        ''' <summary>
        ''' Records the request in PrintOptions; there is no print engine here.
        ''' </summary>
        Public Sub PrintToPrinter(ByVal pnCopies As Integer, ByVal plCollated As Boolean, ByVal pnStartPage As Integer, ByVal pnEndPage As Integer)
            PrintOptions.Record(pnCopies, plCollated, pnStartPage, pnEndPage)
        End Sub

        ' Nothing is held open, so Close and Dispose have nothing to release.
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' The report as text lines: its name, each table's rows, then each subreport.
        ''' </summary>
        Friend Function GetLines() As List(Of String)
            Dim loLines As New List(Of String) From {Name}
            For Each loTable As Table In Database.Tables
                loLines.Add("")
                loLines.Add("[" & loTable.Name & "]")
                AddDataLines(loLines, loTable.DataSource)
            Next
            For Each loSubreport As ReportDocument In Subreports
                loLines.Add("")
                loLines.AddRange(loSubreport.GetLines())
            Next
            Return loLines
        End Function

        Private Shared Sub AddDataLines(ByVal poLines As List(Of String), ByVal poData As Object)
            If TypeOf poData Is DataSet Then
                For Each loTable As DataTable In CType(poData, DataSet).Tables
                    AddDataLines(poLines, loTable)
                Next
            ElseIf TypeOf poData Is DataTable Then
                Dim loTable As DataTable = CType(poData, DataTable)
                poLines.Add(String.Join(" | ", loTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                For Each loRow As DataRow In loTable.Rows
                    poLines.Add(String.Join(" | ", loRow.ItemArray.Select(Function(v) Convert.ToString(v))))
                Next
            ElseIf TypeOf poData Is IEnumerable AndAlso TypeOf poData IsNot String Then
                ' A list of items: one line of property names, then one line per item.
                Dim llHeader As Boolean = False
                For Each loItem As Object In CType(poData, IEnumerable)
                    Dim loProps As New List(Of PropertyDescriptor)
                    If loItem IsNot Nothing AndAlso TypeOf loItem IsNot String AndAlso Not loItem.GetType().IsPrimitive Then
                        loProps = TypeDescriptor.GetProperties(loItem).Cast(Of PropertyDescriptor).ToList()
                    End If
                    If loProps.Count = 0 Then
                        poLines.Add(Convert.ToString(loItem))
                    Else
                        If Not llHeader Then poLines.Add(String.Join(" | ", loProps.Select(Function(p) p.Name)))
                        llHeader = True
                        poLines.Add(String.Join(" | ", loProps.Select(Function(p) Convert.ToString(p.GetValue(loItem)))))
                    End If
                Next
            ElseIf poData IsNot Nothing Then
                poLines.Add(Convert.ToString(poData))
            End If
        End Sub

    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class Table
        Public Property Name As String

        Public ReadOnly Property DataSource As Object

        Public Sub SetDataSource(ByVal poData As Object)
            _DataSource = poData
        End Sub
    End Class

    ''' <summary>
    ''' The printer chosen and the last PrintToPrinter request.
    ''' </summary>
    Public Class PrintOptions
        Public Property PrinterName As String
        Public ReadOnly Property PrintCount As Integer
        Public ReadOnly Property Copies As Integer
        Public ReadOnly Property Collated As Boolean
        Public ReadOnly Property StartPage As Integer
        Public ReadOnly Property EndPage As Integer

        Friend Sub Record(ByVal pnCopies As Integer, ByVal plCollated As Boolean, ByVal pnStartPage As Integer, ByVal pnEndPage As Integer)
            _PrintCount += 1
            _Copies = pnCopies
            _Collated = plCollated
            _StartPage = pnStartPage
            _EndPage = pnEndPage
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New List(Of Section)
    End Class

    Public Class Section
        Public ReadOnly Property ReportObjects As New List(Of ReportObject)
    End Class

    ''' <summary>
    ''' A text or field object placed on a section; keeps the font applied to it.
    ''' </summary>
    Public Class ReportObject
        Public Sub New(ByVal peKind As ReportObjectKind, ByVal pcName As String)
            Kind = peKind
            Name = pcName
        End Sub

        Public ReadOnly Property Kind As ReportObjectKind
        Public ReadOnly Property Name As String
        Public ReadOnly Property Font As Font = New Font(FontFamily.GenericSansSerif, 10)

        Public Sub ApplyFont(ByVal poFont As Font)
            _Font = poFont
        End Sub
    End Class

End Namespace
