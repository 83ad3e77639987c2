' Stand-in for Microsoft Excel interop (not the real product): opens a workbook's cells and exports them as PDF.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Created by CreateObject("Excel.Application").
    ''' </summary>
    <ComVisible(True), ProgId("Excel.Application")>
    Public Class Application
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks

        ' There is no process to end.
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>
        ''' Reads the cells of a SpreadsheetML (XML) workbook; any other file is read as lines of text.
        ''' </summary>
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing) As Workbook
            Dim loRows As New List(Of String)
            Dim loDocument As XDocument = Nothing
            Try
                loDocument = XDocument.Load(Filename)
            Catch ex As Xml.XmlException
                loRows.AddRange(File.ReadAllLines(Filename))
            End Try
            If loDocument IsNot Nothing Then
                For Each loRow As XElement In loDocument.Descendants().Where(Function(e) e.Name.LocalName = "Row")
                    loRows.Add(String.Join(" | ", loRow.Elements().Where(Function(e) e.Name.LocalName = "Cell").Select(Function(e) e.Value)))
                Next
            End If
            Return New Workbook(Filename, loRows)
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _cFileName As String
        Private _oRows As List(Of String)

        Friend Sub New(ByVal pcFileName As String, ByVal poRows As List(Of String))
            _cFileName = pcFileName
            _oRows = poRows
        End Sub

        ''' <summary>
        ''' Writes the cells, one row per line, as a PDF; the other options are not used.
        ''' </summary>
        Public Sub ExportAsFixedFormat(ByVal Type As XlFixedFormatType, Optional ByVal Filename As Object = Nothing, Optional ByVal Quality As Object = Nothing,
                                       Optional ByVal IncludeDocProperties As Object = Nothing, Optional ByVal IgnorePrintAreas As Object = Nothing,
                                       Optional ByVal From As Object = Nothing, Optional ByVal [To] As Object = Nothing, Optional ByVal OpenAfterPublish As Object = Nothing)
            If _oRows Is Nothing Then Throw New InvalidOperationException("The workbook is closed.")
            Dim lcTarget As String = If(TypeOf Filename Is String, CStr(Filename), Path.ChangeExtension(_cFileName, ".pdf"))
            PdfText.WritePdf(lcTarget, New String() {Path.GetFileName(_cFileName), ""}.Concat(_oRows))
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            _oRows = Nothing
        End Sub
    End Class

    Public Enum XlFixedFormatType
        xlTypePDF
    End Enum

    Public Enum XlFixedFormatQuality
        xlQualityStandard
    End Enum

End Namespace
