' Sorts calendar events by sequence number first, then by the event date's day, month, year, hour
' and minute, in that order. When every one of these ties, it returns zero.
Option Compare Text

Namespace R_GolfCalendar
Class EventComparer
    Implements IComparer(Of IEvent)
    Public Function Compare(x As IEvent, y As IEvent) As Integer Implements IComparer(Of IEvent).Compare
        Dim returnVal As Integer
        returnVal = x.SeqNo.CompareTo(y.SeqNo)
        If returnVal = 0 Then
            ' Day is compared before month and year. With equal SeqNo, an event on 2 March
            ' therefore sorts before one on 5 January. Seconds are never compared.
            returnVal = x.EventDate.Day.CompareTo(y.EventDate.Day)
            If returnVal = 0 Then
                returnVal = x.EventDate.Month.CompareTo(y.EventDate.Month)
                If returnVal = 0 Then
                    returnVal = x.EventDate.Year.CompareTo(y.EventDate.Year)
                    If returnVal = 0 Then
                        returnVal = x.EventDate.Hour.CompareTo(y.EventDate.Hour)
                        If returnVal = 0 Then
                            returnVal = x.EventDate.Minute.CompareTo(y.EventDate.Minute)
                            If (returnVal = 0) Then
                                returnVal = x.SeqNo.CompareTo(y.SeqNo)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return returnVal
    End Function
End Class
End Namespace
