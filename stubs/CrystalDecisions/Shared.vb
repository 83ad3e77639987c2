' Stand-in for Crystal Reports (not the real product): the CrystalDecisions.Shared enums the tree uses.

Namespace Global.CrystalDecisions.Shared

    Public Enum ExportFormatType
        CrystalReport
        PortableDocFormat
    End Enum

    Public Enum ReportObjectKind
        TextObject
        FieldObject
    End Enum

    Public Enum DayFormat
        NumericDay
        LeadingZeroNumericDay
    End Enum

    Public Enum MonthFormat
        NumericMonth
        LeadingZeroNumericMonth
        ShortMonth
    End Enum

    Public Enum YearFormat
        ShortYear
        LongYear
    End Enum

End Namespace
