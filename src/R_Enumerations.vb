''' <summary>
''' Define numeric codes for date and time formatting parts: separator, field order, and day, month,
''' year, hour, minute, second and half-day or full-day styles. Every member starts at 1, so a zero
''' value matches none.
''' </summary>
Public Enum R_DateSeparator
    Hyphen = 1
    Slash = 2
End Enum

Public Enum R_DateOrder
    DayMonthYear = 1
    MonthDayYear = 2
    YearMonthDay = 3
End Enum

Public Enum R_DayFormat
    LeadingZeroNumericDay = 1
    NumericDay = 2
    LongDay = 3
    ShortDay = 4
End Enum

Public Enum R_MonthFormat
    LeadingZeroNumericMonth = 1
    NumericMonth = 2
    LongMonth = 3
    ShortMonth = 4
End Enum

Public Enum R_YearFormat
    LongYear = 1
    ShortYear = 2
End Enum

Public Enum R_HourFormat
    LeadingZeroNumericHour = 1
    NumericHour = 2
End Enum

Public Enum R_MinuteFormat
    LeadingZeroNumericMinute = 1
    NumericMinute = 2
End Enum

Public Enum R_SecondFormat
    LeadingZeroNumericSecond = 1
    NumericSecond = 2
End Enum

Public Enum R_TimeBaseFormat
    HalfDay = 1
    FullDay = 2
End Enum
