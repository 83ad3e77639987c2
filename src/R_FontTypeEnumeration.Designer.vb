Public Class R_FontTypeEnumeration

#Region "Enumerator Of Controls"

    Public Enum eFontType
        Reguler
        Caption
        Header
        GroupBox
        Notes
    End Enum

#End Region

End Class
