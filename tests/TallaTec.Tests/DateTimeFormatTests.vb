Imports TallaTec

''' <summary>R_DateTimeFormat: the catalogue of patterns and the parsing of a chosen pattern.</summary>
Public Class DateTimeFormatTests

    <Fact>
    Public Sub DatePatternGivesOrderSeparatorAndParts()
        R_DateTimeFormat.R_GetFormatDateEnum("yyyy-MM-dd")
        Assert.Equal(R_DateOrder.YearMonthDay, R_DateTimeFormat.R_OrderFormat)
        Assert.Equal(R_DateSeparator.Hyphen, R_DateTimeFormat.R_SeparatorFormat)
        Assert.Equal(R_MonthFormat.LeadingZeroNumericMonth, R_DateTimeFormat.R_MonthEnum)

        R_DateTimeFormat.R_GetFormatDateEnum("M/d/yy")
        Assert.Equal(R_DateOrder.MonthDayYear, R_DateTimeFormat.R_OrderFormat)
        Assert.Equal(R_DateSeparator.Slash, R_DateTimeFormat.R_SeparatorFormat)
        Assert.Equal(R_DayFormat.NumericDay, R_DateTimeFormat.R_DayEnum)
        Assert.Equal(R_YearFormat.ShortYear, R_DateTimeFormat.R_YearEnum)

        R_DateTimeFormat.R_GetFormatDateEnum("dd-MMM-yyyy")
        Assert.Equal(R_DateOrder.DayMonthYear, R_DateTimeFormat.R_OrderFormat)
        Assert.Equal(R_MonthFormat.ShortMonth, R_DateTimeFormat.R_MonthEnum)
    End Sub

    <Fact>
    Public Sub TimePatternGivesClockAndParts()
        R_DateTimeFormat.R_GetFormatTimeEnum("h:mm tt")
        Assert.Equal(R_HourFormat.NumericHour, R_DateTimeFormat.R_HourEnum)
        Assert.Equal(R_TimeBaseFormat.HalfDay, R_DateTimeFormat.R_TimeBaseEnum)

        R_DateTimeFormat.R_GetFormatTimeEnum("HH:mm")
        Assert.Equal(R_HourFormat.LeadingZeroNumericHour, R_DateTimeFormat.R_HourEnum)
        Assert.Equal(R_MinuteFormat.LeadingZeroNumericMinute, R_DateTimeFormat.R_MinuteEnum)
        Assert.Equal(R_TimeBaseFormat.FullDay, R_DateTimeFormat.R_TimeBaseEnum)
    End Sub

End Class
