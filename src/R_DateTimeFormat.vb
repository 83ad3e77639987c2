' Turns .NET-style date and time pattern strings into enum settings, and supplies fixed lists of
' patterns to choose from. R_GetFormatDateEnum and R_GetFormatTimeEnum split a pattern and map
' each token through the small R_Get*Enum functions. They then overwrite the shared fields, which
' the Friend read-only properties expose process-wide, so the last call wins. Option Compare Text
' makes the Select Case matching case-insensitive, so "MM" and "mm" reach the same branch.
' String.Contains stays case-sensitive, hence the ToLower calls.
Option Compare Text

Public Class R_DateTimeFormat

    'date
    Private Shared _DayEnumValue As R_DayFormat = R_DayFormat.LeadingZeroNumericDay
    Friend Shared ReadOnly Property R_DayEnum() As R_DayFormat
        Get
            Return _DayEnumValue
        End Get
    End Property

    Private Shared _MonthEnumValue As R_MonthFormat = R_MonthFormat.LeadingZeroNumericMonth
    Friend Shared ReadOnly Property R_MonthEnum() As R_MonthFormat
        Get
            Return _MonthEnumValue
        End Get
    End Property

    Private Shared _YearEnumValue As R_YearFormat = R_YearFormat.LongYear
    Friend Shared ReadOnly Property R_YearEnum() As R_YearFormat
        Get
            Return _YearEnumValue
        End Get
    End Property


    Private Shared _Separator As R_DateSeparator = R_DateSeparator.Hyphen
    Friend Shared ReadOnly Property R_SeparatorFormat() As R_DateSeparator
        Get
            Return _Separator
        End Get
    End Property



    Private Shared _DateOrder As R_DateOrder = R_DateOrder.DayMonthYear
    Friend Shared ReadOnly Property R_OrderFormat() As R_DateOrder
        Get
            Return _DateOrder
        End Get
    End Property

    'time
    Private Shared _HourEnumValue As R_HourFormat = R_HourFormat.LeadingZeroNumericHour
    Friend Shared ReadOnly Property R_HourEnum() As R_HourFormat
        Get
            Return _HourEnumValue
        End Get
    End Property

    Private Shared _MinuteEnumValue As R_MinuteFormat = R_MinuteFormat.LeadingZeroNumericMinute
    Friend Shared ReadOnly Property R_MinuteEnum() As R_MinuteFormat
        Get
            Return _MinuteEnumValue
        End Get
    End Property


    Private Shared _SecondEnumValue As R_SecondFormat = R_SecondFormat.LeadingZeroNumericSecond
    Friend Shared ReadOnly Property R_SecondEnum() As R_SecondFormat
        Get
            Return _SecondEnumValue
        End Get
    End Property

    Private Shared _TimeBaseEnumValue As R_TimeBaseFormat = R_TimeBaseFormat.HalfDay
    Friend Shared ReadOnly Property R_TimeBaseEnum() As R_TimeBaseFormat
        Get
            Return _TimeBaseEnumValue
        End Get
    End Property


    ''' <summary>
    ''' Each getter builds a new list on every call, so callers may change it freely; every short
    ''' date pattern here separates its parts with "/" or "-", which R_GetFormatDateEnum can split.
    ''' </summary>
    Public Shared Function R_GetAvailableShortDateFormat() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)

        oResult.Add(New R_FormatValue With {.OFORMAT = "M/d/yyyy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "M/d/yy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "MM/dd/yy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "MM/dd/yyyy"})

        oResult.Add(New R_FormatValue With {.OFORMAT = "yy/MM/dd"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "yyyy-MM-dd"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "dd-MMM-yy"})

        oResult.Add(New R_FormatValue With {.OFORMAT = "dd/MM/yyyy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "dd/MM/yy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "d-MMM-yy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "d-MMM-yyyy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "dd-MMM-yyyy"})

        Return oResult
    End Function

    Public Shared Function R_GetAvailableLongDateFormat() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)
        oResult.Add(New R_FormatValue With {.OFORMAT = "dddd, MMMM d, yyyy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "MMMM d, yyyy"})

        oResult.Add(New R_FormatValue With {.OFORMAT = "dddd, d MMMM, yyyy"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "d MMMM, yyyy"})

        Return oResult
    End Function

    Public Shared Function R_GetAvailableNumberFormat() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)
        oResult.Add(New R_FormatValue With {.OFORMAT = "."})
        oResult.Add(New R_FormatValue With {.OFORMAT = ","})

        Return oResult

    End Function
    ''' <summary>
    ''' All short time patterns keep a colon after the hour, which R_GetFormatTimeEnum needs; the
    ''' "tt" entries select HalfDay there and the others FullDay.
    ''' </summary>
    Public Shared Function R_GetAvailableShortTimeFormat() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)
        oResult.Add(New R_FormatValue With {.OFORMAT = "h:mm tt"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "hh:mm tt"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "H:mm"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "HH:mm"})
        Return oResult
    End Function
    Public Shared Function R_GetAvailableLongTimeFormat() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)
        oResult.Add(New R_FormatValue With {.OFORMAT = "h:mm:ss tt"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "hh:mm:ss tt"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "H:mm:ss"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "HH:mm:ss"})
        Return oResult
    End Function
    Public Shared Function R_GetAvailableRoundingMethod() As List(Of R_FormatValue)
        Dim oResult As New List(Of R_FormatValue)
        oResult.Add(New R_FormatValue With {.OFORMAT = "Up"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "Down"})
        oResult.Add(New R_FormatValue With {.OFORMAT = "UpDown"})
        Return oResult
    End Function

    ''' <summary>
    ''' Tokens arrive lowered; anything but one to four d's falls back to LeadingZeroNumericDay, the
    ''' field's default.
    ''' </summary>
    Private Shared Function R_GetDayEnum(ByVal pcStringFormat As String) As R_DayFormat
        Select Case pcStringFormat
            Case "d"
                Return R_DayFormat.NumericDay
            Case "dd"
                Return R_DayFormat.LeadingZeroNumericDay
            Case "ddd"
                Return R_DayFormat.ShortDay
            Case "dddd"
                Return R_DayFormat.LongDay
            Case Else
                Return R_DayFormat.LeadingZeroNumericDay
        End Select

    End Function

    ''' <summary>
    ''' Because of Option Compare Text, "MMM" matches "mmm" and gives ShortMonth; unknown tokens
    ''' fall back to LeadingZeroNumericMonth.
    ''' </summary>
    Private Shared Function R_GetMonthEnum(ByVal pcStringFormat As String) As R_MonthFormat
        Select Case pcStringFormat
            Case "m"
                Return R_MonthFormat.NumericMonth
            Case "mm"
                Return R_MonthFormat.LeadingZeroNumericMonth
            Case "mmm"
                Return R_MonthFormat.ShortMonth
            Case "mmmm"
                Return R_MonthFormat.LongMonth
            Case Else
                Return R_MonthFormat.LeadingZeroNumericMonth
        End Select
    End Function

    ''' <summary>
    ''' Only "yy" gives ShortYear; "y", "yyy" and anything else give LongYear.
    ''' </summary>
    Private Shared Function R_GetYearEnum(ByVal pcStringFormat As String) As R_YearFormat
        Select Case pcStringFormat
            Case "yy"
                Return R_YearFormat.ShortYear
            Case "yyyy"
                Return R_YearFormat.LongYear
            Case Else
                Return R_YearFormat.LongYear
        End Select

    End Function


    ''' <summary>
    ''' Overwrites the separator, order, day, month and year fields. A d, an m and a y must each
    ''' occur in some part; otherwise FirstOrDefault yields Nothing and .ToString throws
    ''' NullReferenceException, after the separator and order have already changed.
    ''' </summary>
    Friend Shared Sub R_GetFormatDateEnum(ByVal pcStringFormat As String)
        Dim oValue() As String
        Dim lcValue As String
        ' A hyphen wins when present; any other pattern, even one with no "/", is split on "/" and
        ' recorded as Slash.
        If pcStringFormat.Contains("-") Then
            oValue = pcStringFormat.Split("-") : _Separator = R_DateSeparator.Hyphen
        Else
            oValue = pcStringFormat.Split("/") : _Separator = R_DateSeparator.Slash
        End If

        ' FindIndex returns -1 when no part matches, which just fails the zero tests below.
        Dim liDayFormatIndex As Integer = Array.FindIndex(Of String)(oValue, Function(c As String) c.ToLower.Contains("d"))
        Dim liMonthFormatIndex As Integer = Array.FindIndex(Of String)(oValue, Function(c As String) c.ToLower.Contains("m"))

        ' Only the first part decides. "M/d/yyyy" gives day index 1 and month index 0, so
        ' MonthDayYear; "yyyy-MM-dd" has neither at 0, so YearMonthDay.
        If liDayFormatIndex = 0 Then
            _DateOrder = R_DateOrder.DayMonthYear
        ElseIf liMonthFormatIndex = 0 Then
            _DateOrder = R_DateOrder.MonthDayYear
        Else
            _DateOrder = R_DateOrder.YearMonthDay
        End If

        ' The first part containing d is taken whole, so "dd-MMM-yy" yields "dd" →
        ' LeadingZeroNumericDay, then "mmm" → ShortMonth and "yy" → ShortYear.
        lcValue = (From x In oValue Where x.ToLower.Contains("d") Select x).FirstOrDefault _
            .ToString.ToLower
        _DayEnumValue = R_GetDayEnum(lcValue)

        lcValue = (From x In oValue Where x.ToLower.Contains("m") Select x).FirstOrDefault _
            .ToString.ToLower
        _MonthEnumValue = R_GetMonthEnum(lcValue)

        lcValue = (From x In oValue Where x.ToLower.Contains("y") Select x).FirstOrDefault _
            .ToString.ToLower
        _YearEnumValue = R_GetYearEnum(lcValue)


    End Sub


    ''' <summary>
    ''' "HH" is lowered to "hh" before it gets here; the 12/24-hour choice is kept in
    ''' _TimeBaseEnumValue instead.
    ''' </summary>
    Private Shared Function R_GetHourEnum(ByVal pcStringFormat As String) As R_HourFormat
        Select Case pcStringFormat
            Case "h"
                Return R_HourFormat.NumericHour
            Case "hh"
                Return R_HourFormat.LeadingZeroNumericHour
            Case Else
                Return R_HourFormat.LeadingZeroNumericHour
        End Select
    End Function


    Private Shared Function R_GetMinuteEnum(ByVal pcStringFormat As String) As R_MinuteFormat
        Select Case pcStringFormat
            Case "m"
                Return R_MinuteFormat.NumericMinute
            Case "mm"
                Return R_MinuteFormat.LeadingZeroNumericMinute
            Case Else
                Return R_MinuteFormat.LeadingZeroNumericMinute
        End Select
    End Function


    Private Shared Function R_GetSecondEnum(ByVal pcStringFormat As String) As R_SecondFormat
        Select Case pcStringFormat
            Case "s"
                Return R_SecondFormat.NumericSecond
            Case "ss"
                Return R_SecondFormat.LeadingZeroNumericSecond
            Case Else
                Return R_SecondFormat.LeadingZeroNumericSecond
        End Select
    End Function

    ''' <summary>
    ''' Expects at least one colon (or dot). The hour is the text before the first one.
    ''' </summary>
    Friend Shared Sub R_GetFormatTimeEnum(ByVal pcStringFormat As String)
        Dim oTmp() As String
        Dim lcValue As String
        ' id-ID separates hour and minute with "." (HH.mm).
        oTmp = pcStringFormat.Split(":"c, "."c)

        ' Splitting "h:mm:ss tt" gives h, mm and "ss tt", and "h" maps to NumericHour. A pattern
        ' with neither ":" nor "." leaves one element, so oTmp(1) below throws
        ' IndexOutOfRangeException.
        lcValue = oTmp(0).ToLower
        _HourEnumValue = R_GetHourEnum(lcValue)

        ' Minutes are looked for in the part between the first and second colon. Seconds and the
        ' tt marker are looked for in everything after the first colon.
        If Not String.IsNullOrEmpty(oTmp(1)) Then
            ' For "h:mm tt", the second piece is "mm tt", so it is split on spaces to isolate the
            ' minute token.
            If oTmp(1).Contains(" ") Then
                lcValue = (From x In oTmp(1).Split(" ") Where x.ToLower.Contains("m") Select x).FirstOrDefault _
                    .ToString.ToLower
                _MinuteEnumValue = R_GetMinuteEnum(lcValue)
            Else
                _MinuteEnumValue = R_GetMinuteEnum(oTmp(1))

            End If
            ' Rejoins every piece after the hour, so "h:mm:ss tt" becomes "mm ss tt", and the
            ' seconds token and tt are found wherever they sat.
            Dim lcAfterHour As String = String.Join(" ", oTmp, 1, oTmp.Length - 1)
            ' Patterns without seconds, such as "HH:mm", leave _SecondEnumValue at its default or
            ' at the previous call's value.
            If lcAfterHour.ToLower.Contains("s") Then
                lcValue = (From x In lcAfterHour.Split(" ") Where x.ToLower.Contains("s") Select x).FirstOrDefault _
                    .ToString.ToLower

                _SecondEnumValue = R_GetSecondEnum(lcValue)
            End If
            ' Any t after the hour means HalfDay, so "HH:mm:ss" gives FullDay. When oTmp(1) is
            ' empty, as in "h:", minutes, seconds and time base all stay unchanged.
            If lcAfterHour.ToLower.Contains("t") Then
                _TimeBaseEnumValue = R_TimeBaseFormat.HalfDay
            Else
                _TimeBaseEnumValue = R_TimeBaseFormat.FullDay
            End If
        End If


    End Sub

End Class
