' Edits an event's text in a dialog. Setting R_Event shows the text and stores a clone in
' R_NewEvent. OK copies the typed text into that clone only, and Cancel leaves it untouched, so
' the caller reads R_NewEvent after an OK result.
Namespace R_GolfCalendar
Public Class R_EventDetail
    Private _event As IEvent
    Private _newEvent As IEvent

    Public ReadOnly Property R_NewEvent() As IEvent
        Get
            Return _newEvent
        End Get
    End Property

    Public Property R_Event() As IEvent
        Get
            Return _event
        End Get
        Set(value As IEvent)
            _event = value
            ' FillValue reads the new value at once, so it must not be Nothing.
            FillValue()
        End Set
    End Property

    Private Sub FillValue()
        txtEventName.Text = _event.EventText
        ' The dialog edits this copy, so the event passed in keeps its text.
        _newEvent = _event.Clone()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _newEvent.EventText = txtEventName.Text
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub
End Class
End Namespace
