' A plain note implementing IEvent. By default it has a white background, black Arial 8 text and
' SeqNo 1, is editable and shows tooltips. Clone copies every settable property into a new
' NoteEvent, and IsStatusEvent is fixed to False.
Namespace R_GolfCalendar

Public Class NoteEvent
    Implements IEvent
    Public Property EventDate() As DateTime Implements IEvent.EventDate
    Public Property EventColor() As Color = Color.FromArgb(255, 255, 255) Implements IEvent.EventColor
    Public Property EventFont() As Font = New Font("Arial", 8) Implements IEvent.EventFont
    Public Property EventText() As String Implements IEvent.EventText
    Public Property EventTextColor() As Color = Color.FromArgb(0, 0, 0) Implements IEvent.EventTextColor
    Public Property SeqNo() As Integer = 1 Implements IEvent.SeqNo
    Public Property ReadOnlyEvent() As Boolean = False Implements IEvent.ReadOnlyEvent
    Public Property TooltipEnabled() As Boolean = True Implements IEvent.TooltipEnabled
    ''' <summary>
    ''' The copy refers to the same Font and string instances, because reference types are assigned
    ''' directly; colors and the other value fields are copied.
    ''' </summary>
    Public Function Clone() As IEvent Implements IEvent.Clone
        Dim clonedNoteEvent = New NoteEvent()
        clonedNoteEvent.EventDate = EventDate
        clonedNoteEvent.EventColor = EventColor
        clonedNoteEvent.EventFont = EventFont
        clonedNoteEvent.EventText = EventText
        clonedNoteEvent.EventTextColor = EventTextColor
        clonedNoteEvent.SeqNo = SeqNo
        clonedNoteEvent.ReadOnlyEvent = ReadOnlyEvent
        clonedNoteEvent.TooltipEnabled = TooltipEnabled
        Return clonedNoteEvent
    End Function

    ''' <summary>
    ''' Always reports False and ignores assignments, so a note is never a status event and Clone
    ''' need not copy this.
    ''' </summary>
    Public Property IsStatusEvent() As Boolean Implements IEvent.IsStatusEvent
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

End Namespace
