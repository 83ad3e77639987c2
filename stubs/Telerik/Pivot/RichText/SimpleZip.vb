' Stand-in for Telerik UI for WinForms (not the real product): the smallest zip writer and
' reader the DOCX provider needs (entries written stored; read stored or deflated).
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace Global.Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx

    Friend NotInheritable Class SimpleZip
        Private Shared ReadOnly _oCrcTable As UInteger() = MakeCrcTable()

        Private Shared Function MakeCrcTable() As UInteger()
            Dim loTable(255) As UInteger
            For n As UInteger = 0 To 255
                Dim c As UInteger = n
                For k = 0 To 7
                    c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
                Next
                loTable(CInt(n)) = c
            Next
            Return loTable
        End Function

        Private Shared Function Crc32(ByVal poData As Byte()) As UInteger
            Dim c As UInteger = &HFFFFFFFFUI
            For Each b In poData
                c = _oCrcTable(CInt((c Xor b) And &HFFUI)) Xor (c >> 8)
            Next
            Return c Xor &HFFFFFFFFUI
        End Function

        ''' <summary>Writes the entries (name, content) as a zip archive.</summary>
        Public Shared Sub Write(ByVal poOutput As Stream, ByVal poEntries As IList(Of KeyValuePair(Of String, Byte())))
            Dim loBuffer As New MemoryStream
            Dim loWriter As New BinaryWriter(loBuffer)
            Dim loCentral As New MemoryStream
            Dim loCentralWriter As New BinaryWriter(loCentral)
            Const C_Date As UShort = 33 ' 1980-01-01
            For Each loEntry In poEntries
                Dim loName = Encoding.UTF8.GetBytes(loEntry.Key)
                Dim lnCrc = Crc32(loEntry.Value)
                Dim lnOffset = CUInt(loBuffer.Position)
                loWriter.Write(&H4034B50UI)
                loWriter.Write(CUShort(20)) : loWriter.Write(CUShort(0)) : loWriter.Write(CUShort(0))
                loWriter.Write(CUShort(0)) : loWriter.Write(C_Date)
                loWriter.Write(lnCrc) : loWriter.Write(CUInt(loEntry.Value.Length)) : loWriter.Write(CUInt(loEntry.Value.Length))
                loWriter.Write(CUShort(loName.Length)) : loWriter.Write(CUShort(0))
                loWriter.Write(loName) : loWriter.Write(loEntry.Value)

                loCentralWriter.Write(&H2014B50UI)
                loCentralWriter.Write(CUShort(20)) : loCentralWriter.Write(CUShort(20)) : loCentralWriter.Write(CUShort(0)) : loCentralWriter.Write(CUShort(0))
                loCentralWriter.Write(CUShort(0)) : loCentralWriter.Write(C_Date)
                loCentralWriter.Write(lnCrc) : loCentralWriter.Write(CUInt(loEntry.Value.Length)) : loCentralWriter.Write(CUInt(loEntry.Value.Length))
                loCentralWriter.Write(CUShort(loName.Length)) : loCentralWriter.Write(CUShort(0)) : loCentralWriter.Write(CUShort(0))
                loCentralWriter.Write(CUShort(0)) : loCentralWriter.Write(CUShort(0)) : loCentralWriter.Write(0UI)
                loCentralWriter.Write(lnOffset) : loCentralWriter.Write(loName)
            Next
            Dim lnCentralOffset = CUInt(loBuffer.Position)
            loWriter.Write(loCentral.ToArray())
            loWriter.Write(&H6054B50UI)
            loWriter.Write(CUShort(0)) : loWriter.Write(CUShort(0))
            loWriter.Write(CUShort(poEntries.Count)) : loWriter.Write(CUShort(poEntries.Count))
            loWriter.Write(CUInt(loCentral.Length)) : loWriter.Write(lnCentralOffset) : loWriter.Write(CUShort(0))
            loWriter.Flush()
            loBuffer.WriteTo(poOutput)
        End Sub

        ''' <summary>Reads a zip archive into its entries by name.</summary>
        Public Shared Function Read(ByVal poZip As Byte()) As Dictionary(Of String, Byte())
            Dim loResult As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)
            Dim lnEnd = poZip.Length - 22
            Do While lnEnd >= 0 AndAlso BitConverter.ToUInt32(poZip, lnEnd) <> &H6054B50UI
                lnEnd -= 1
            Loop
            If lnEnd < 0 Then Throw New InvalidDataException("Not a zip archive.")
            Dim lnCount = BitConverter.ToUInt16(poZip, lnEnd + 10)
            Dim lnPos = CInt(BitConverter.ToUInt32(poZip, lnEnd + 16))
            For i = 1 To lnCount
                Dim lnMethod = BitConverter.ToUInt16(poZip, lnPos + 10)
                Dim lnCompressed = CInt(BitConverter.ToUInt32(poZip, lnPos + 20))
                Dim lnSize = CInt(BitConverter.ToUInt32(poZip, lnPos + 24))
                Dim lnNameLength = BitConverter.ToUInt16(poZip, lnPos + 28)
                Dim lnExtraLength = BitConverter.ToUInt16(poZip, lnPos + 30)
                Dim lnCommentLength = BitConverter.ToUInt16(poZip, lnPos + 32)
                Dim lnLocal = CInt(BitConverter.ToUInt32(poZip, lnPos + 42))
                Dim lcName = Encoding.UTF8.GetString(poZip, lnPos + 46, lnNameLength)
                Dim lnData = lnLocal + 30 + BitConverter.ToUInt16(poZip, lnLocal + 26) + BitConverter.ToUInt16(poZip, lnLocal + 28)
                Dim loContent(lnSize - 1) As Byte
                If lnMethod = 0 Then
                    Array.Copy(poZip, lnData, loContent, 0, lnSize)
                Else
                    Using loInflate As New DeflateStream(New MemoryStream(poZip, lnData, lnCompressed), CompressionMode.Decompress)
                        Dim lnRead = 0
                        Do While lnRead < lnSize
                            Dim n = loInflate.Read(loContent, lnRead, lnSize - lnRead)
                            If n = 0 Then Exit Do
                            lnRead += n
                        Loop
                    End Using
                End If
                loResult(lcName) = loContent
                lnPos += 46 + lnNameLength + lnExtraLength + lnCommentLength
            Next
            Return loResult
        End Function
    End Class

End Namespace
