' Holds an IEvent together with its calendar date and a Rectangle area.
Imports System.Drawing

Namespace R_GolfCalendar
Friend Class CalendarEvent
    Public Property EventArea() As Rectangle
    Public Property CalendarEvent() As IEvent
    Public Property CalendarDate() As DateTime
End Class
End Namespace
