' Stand-in for Telerik UI for WinForms (not the real product): the pivot grid's texts and their
' string ids, written from their callers in src/.

Namespace Global.Telerik.WinControls.UI

    ''' <summary>The ids of the pivot grid's texts (each constant's value is its own name).</summary>
    Public Class PivotStringId
        Public Const GrandTotal As String = "GrandTotal"
        Public Const AggregateNameFormat As String = "AggregateNameFormat"
        Public Const Sum As String = "Sum"
        Public Const Count As String = "Count"
        Public Const Average As String = "Average"
        Public Const Min As String = "Min"
        Public Const Max As String = "Max"
    End Class

    ''' <summary>Gives the pivot grid's texts; a subclass set as CurrentProvider replaces them.</summary>
    Public Class PivotGridLocalizationProvider
        Inherits Telerik.WinControls.Localization.LocalizationProvider(Of PivotGridLocalizationProvider)

        Public Overrides Function GetLocalizedString(ByVal id As String) As String
            Select Case id
                Case PivotStringId.GrandTotal
                    Return "Grand Total"
                Case PivotStringId.AggregateNameFormat
                    Return "{0} of {1}"
                Case PivotStringId.Sum, PivotStringId.Count, PivotStringId.Average, PivotStringId.Min, PivotStringId.Max
                    Return id
            End Select
            Return ""
        End Function
    End Class

End Namespace
