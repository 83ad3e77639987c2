' Stand-in helper for the Crystal Reports and Excel stand-ins (not part of any real product): writes lines of text as a PDF.
Imports System.IO
Imports System.Text

Namespace Global

    ''' <summary>
    ''' Writes lines of text as a plain PDF (A4 pages, Courier, Latin-1 characters; others become "?").
    ''' </summary>
    Friend Module PdfText

        Private Const LinesPerPage As Integer = 66
        Private Const CharsPerLine As Integer = 95

        Friend Sub WritePdf(ByVal pcFileName As String, ByVal poLines As IEnumerable(Of String))
            ' Long lines are wrapped, then cut into pages.
            Dim loLines As New List(Of String)
            For Each lcLine As String In poLines
                lcLine = If(lcLine, "").Replace(vbTab, "    ")
                Do
                    loLines.Add(Left(lcLine, CharsPerLine))
                    lcLine = Mid(lcLine, CharsPerLine + 1)
                Loop While lcLine.Length > 0
            Next
            Dim lnPages As Integer = Math.Max(1, CInt(Math.Ceiling(loLines.Count / LinesPerPage)))

            ' Objects: 1 catalog, 2 page tree, 3 font, then a page and its content per page.
            Dim loObjects As New List(Of String)
            Dim loKids As New StringBuilder()
            For lnPage As Integer = 0 To lnPages - 1
                loKids.Append(CStr(4 + lnPage * 2) & " 0 R ")
            Next
            loObjects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            loObjects.Add("<< /Type /Pages /Kids [" & loKids.ToString() & "] /Count " & lnPages & " >>")
            loObjects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>")
            For lnPage As Integer = 0 To lnPages - 1
                Dim loContent As New StringBuilder("BT /F1 9 Tf 11 TL 40 800 Td" & vbLf)
                For Each lcLine As String In loLines.Skip(lnPage * LinesPerPage).Take(LinesPerPage)
                    loContent.Append("(" & lcLine.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*" & vbLf)
                Next
                loContent.Append("ET")
                loObjects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & CStr(5 + lnPage * 2) & " 0 R >>")
                loObjects.Add("<< /Length " & loContent.Length & " >>" & vbLf & "stream" & vbLf & loContent.ToString() & vbLf & "endstream")
            Next

            Using loStream As New FileStream(pcFileName, FileMode.Create, FileAccess.Write)
                Dim loOffsets As New List(Of Long)
                WriteText(loStream, "%PDF-1.4" & vbLf)
                For lnObject As Integer = 0 To loObjects.Count - 1
                    loOffsets.Add(loStream.Position)
                    WriteText(loStream, CStr(lnObject + 1) & " 0 obj" & vbLf & loObjects(lnObject) & vbLf & "endobj" & vbLf)
                Next
                Dim lnXref As Long = loStream.Position
                WriteText(loStream, "xref" & vbLf & "0 " & CStr(loObjects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each lnOffset As Long In loOffsets
                    WriteText(loStream, lnOffset.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                WriteText(loStream, "trailer" & vbLf & "<< /Size " & CStr(loObjects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & lnXref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub

        ' One byte per character: Latin-1 stays, everything else (and the range WinAnsi uses differently) becomes "?".
        Private Sub WriteText(ByVal poStream As Stream, ByVal pcText As String)
            Dim loBytes(pcText.Length - 1) As Byte
            For lnChar As Integer = 0 To pcText.Length - 1
                Dim lnCode As Integer = AscW(pcText(lnChar))
                loBytes(lnChar) = CByte(If(lnCode > 255 OrElse (lnCode >= 128 AndAlso lnCode < 160), 63, lnCode))
            Next
            poStream.Write(loBytes, 0, loBytes.Length)
        End Sub

    End Module

End Namespace
