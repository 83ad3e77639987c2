' Replacement for the maker's HelperStreamExtensionLibrary (not the original): the Slices extension that cuts data into chunks.
Imports System.Runtime.CompilerServices

Namespace Global.HelperStreamExtensionLibrary

    Public Module SliceExtensions

        ''' <summary>The items (of type T) in consecutive slices of pnSize items; the last one is shorter unless plPad fills it up with default values.</summary>
        <Extension()>
        Public Iterator Function Slices(Of T)(ByVal poSource As IEnumerable, ByVal pnSize As Integer, ByVal plPad As Boolean) As IEnumerable(Of T())
            If pnSize <= 0 Then Throw New ArgumentOutOfRangeException("pnSize")
            Dim loSlice As New List(Of T)(pnSize)
            For Each loItem As T In poSource
                loSlice.Add(loItem)
                If loSlice.Count = pnSize Then
                    Yield loSlice.ToArray()
                    loSlice.Clear()
                End If
            Next
            If loSlice.Count > 0 Then
                Dim laLast As T() = loSlice.ToArray()
                If plPad Then ReDim Preserve laLast(pnSize - 1)
                Yield laLast
            End If
        End Function

        ''' <summary>Bytes in slices of pnSize bytes, the last one shorter.</summary>
        <Extension()>
        Public Function Slices(ByVal paSource As Byte(), ByVal pnSize As Integer) As IEnumerable(Of Byte())
            Return Slices(Of Byte)(paSource, pnSize, False)
        End Function

    End Module

End Namespace
