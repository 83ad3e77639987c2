Imports System.Globalization
Imports Telerik.WinControls.UI

''' <summary>
''' Numeric mask provider that parses and formats with the culture it is given
''' (R_GlobalVar.CultureFormat), for cultures whose decimal separator is ",".
''' </summary>
Public Class R_NumericMaskTextBoxProvider
    Inherits NumericMaskTextBoxProvider

    Public Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
        MyBase.New(pcMask, poCulture, poOwner)
    End Sub

End Class
