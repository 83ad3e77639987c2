' Stand-in for Telerik UI for WinForms (not the real product): the pivot grid's export to an
' ExcelML (XML spreadsheet) file, written from its callers in src/.
Imports System.Globalization
Imports Telerik.WinControls.UI

Namespace Global.Telerik.WinControls.UI.Export

    ''' <summary>A cell about to be written; its Text may be changed.</summary>
    Public Class PivotExcelCell
        Public Property Text As String
    End Class

    Public Class ExcelPivotCellExportingEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poCell As PivotExcelCell, ByVal pcDataType As String)
            Cell = poCell
            DataType = pcDataType
        End Sub
        Public ReadOnly Property Cell As PivotExcelCell
        ''' <summary>"Number" or "String".</summary>
        Public ReadOnly Property DataType As String
    End Class

    Public Delegate Sub ExcelPivotCellExportingEventHandler(ByVal sender As Object, ByVal e As ExcelPivotCellExportingEventArgs)

    ''' <summary>
    ''' Writes what the pivot grid shows (headers, rows, totals) to an XML spreadsheet file.
    ''' PivotExcelCellFormatting is raised for each cell before it is written.
    ''' </summary>
    Public Class PivotExportToExcelML
        Private Const C_Ss As String = "urn:schemas-microsoft-com:office:spreadsheet"
        Private ReadOnly _oGrid As RadPivotGrid

        Public Event PivotExcelCellFormatting As ExcelPivotCellExportingEventHandler

        Public Sub New(ByVal poGrid As RadPivotGrid)
            _oGrid = poGrid
        End Sub

        Public Property SheetName As String = "Sheet1"
        ''' <summary>When True, the header row is written bold.</summary>
        Public Property ExportVisualSettings As Boolean

        Public Sub RunExport(ByVal pcFileName As String)
            Dim loData = _oGrid.GetShownData()
            Dim ss As XNamespace = C_Ss
            Dim loTable As New XElement(ss + "Table")
            Dim loRows As New List(Of Object())
            loRows.Add(loData.Headers.Cast(Of Object).ToArray())
            loRows.AddRange(loData.Rows)

            For lnRow = 0 To loRows.Count - 1
                Dim loRow As New XElement(ss + "Row")
                For lnColumn = 0 To loRows(lnRow).Length - 1
                    Dim loValue = loRows(lnRow)(lnColumn)
                    Dim llNumber = lnRow > 0 AndAlso IsNumber(loValue)
                    Dim loCell As New PivotExcelCell With {.Text = Convert.ToString(loValue, If(llNumber, CultureInfo.InvariantCulture, CultureInfo.CurrentCulture))}
                    Dim loArgs As New ExcelPivotCellExportingEventArgs(loCell, If(llNumber, "Number", "String"))
                    RaiseEvent PivotExcelCellFormatting(Me, loArgs)
                    Dim loCellElement As New XElement(ss + "Cell", New XElement(ss + "Data", New XAttribute(ss + "Type", loArgs.DataType), If(loCell.Text, "")))
                    If lnRow = 0 AndAlso ExportVisualSettings Then loCellElement.Add(New XAttribute(ss + "StyleID", "header"))
                    loRow.Add(loCellElement)
                Next
                loTable.Add(loRow)
            Next

            Dim loStyles As New XElement(ss + "Styles", New XElement(ss + "Style", New XAttribute(ss + "ID", "header"),
                                                                    New XElement(ss + "Font", New XAttribute(ss + "Bold", "1"))))
            Dim loDoc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing),
                New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""),
                New XElement(ss + "Workbook", New XAttribute(XNamespace.Xmlns + "ss", C_Ss), New XAttribute("xmlns", C_Ss), loStyles,
                    New XElement(ss + "Worksheet", New XAttribute(ss + "Name", If(SheetName, "Sheet1")), loTable)))
            loDoc.Save(pcFileName)
        End Sub

        Private Shared Function IsNumber(ByVal poValue As Object) As Boolean
            Select Case Type.GetTypeCode(If(poValue Is Nothing, Nothing, poValue.GetType()))
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Decimal, TypeCode.Double, TypeCode.Single,
                     TypeCode.SByte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                    Return True
            End Select
            Return False
        End Function
    End Class

End Namespace
