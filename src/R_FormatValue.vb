''' <summary>
''' Wraps one format string, the item type of every R_DateTimeFormat list getter.
''' </summary>
<Serializable>
Public Class R_FormatValue
    Public Property OFORMAT As String
End Class
