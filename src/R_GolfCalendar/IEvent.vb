' Declares the contract for a calendar event: its date, colours, text, font, sequence number and
' display flags.
Namespace R_GolfCalendar
''' <summary>
''' Based from WinForms Calendar Control
''' </summary>
Public Interface IEvent
    ''' <summary>
    ''' Clone returns the interface type, not a concrete class.
    ''' </summary>
    Function Clone() As IEvent
    Property EventDate() As Date
    Property EventColor() As Color
    Property EventText() As String
    Property EventFont() As System.Drawing.Font
    Property EventTextColor() As Color
    Property SeqNo() As Integer
    Property ReadOnlyEvent As Boolean
    Property TooltipEnabled As Boolean
    Property IsStatusEvent As Boolean
End Interface
End Namespace
