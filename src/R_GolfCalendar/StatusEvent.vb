' An IEvent whose text and percentage are computed from its Reserved and Available counts rather
' than stored. It always reports itself as read-only and as a status event, and the setters of
' those flags and of EventText discard their values. The constructor sets its display defaults,
' and Clone copies each setting into a new instance.
Option Compare Text

Namespace R_GolfCalendar
Public Class StatusEvent
    Implements IEvent
    Public Sub New()
        EventColor = Color.FromArgb(255, 255, 255)
        EventFont = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        EventTextColor = Color.FromArgb(0, 0, 0)
        ' Under EventComparer, which compares SeqNo first, 99 places this event after events with
        ' lower sequence numbers.
        SeqNo = 99
        TooltipEnabled = False
    End Sub
    Public Property EventDate() As Date Implements IEvent.EventDate
    Public Property EventColor() As Color Implements IEvent.EventColor
    Public Property EventFont() As Font Implements IEvent.EventFont
    Public Property EventTextColor() As Color Implements IEvent.EventTextColor
    Public Property SeqNo() As Integer Implements IEvent.SeqNo
    Public Property TooltipEnabled() As Boolean Implements IEvent.TooltipEnabled
    Public Property Reserved() As Integer
    Public Property Available() As Integer
    Public Function Clone() As IEvent Implements IEvent.Clone
        Dim c As New StatusEvent
        c.EventDate = EventDate
        c.EventColor = EventColor
        ' Font is a reference type, so the clone shares this same Font object.
        c.EventFont = EventFont
        ' This assignment has no effect because the setter ignores it. The clone's text still
        ' comes from Reserved and Available.
        c.EventText = EventText
        c.EventTextColor = EventTextColor
        c.SeqNo = SeqNo
        c.TooltipEnabled = TooltipEnabled
        c.Reserved = Reserved
        c.Available = Available
        Return c
    End Function
    Public Property EventText As String Implements IEvent.EventText
        Get
            ' For example, Reserved 3 and Available 10 give "3 / 10".
            Return Reserved.ToString() + " / " + Available.ToString
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public ReadOnly Property Percentage() As Integer
        Get
            ' If either count is zero or negative, the result is 0, which also avoids dividing by
            ' zero.
            If Not (Available > 0 And Reserved > 0) Then
                Return 0
            End If

            ' The "/" operator yields a Double, which is rounded to even when converted to
            ' Integer. For example, 1 of 8 gives 12.5, which becomes 12, and 2 of 3 gives 66.67,
            ' which becomes 67.
            Return ((Reserved * 100) / Available)
        End Get
    End Property
    Public Property ReadOnlyEvent() As Boolean Implements IEvent.ReadOnlyEvent
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    Public Property IsStatusEvent() As Boolean Implements IEvent.IsStatusEvent
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class
End Namespace
