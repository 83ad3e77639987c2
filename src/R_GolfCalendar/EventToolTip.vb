Namespace R_GolfCalendar
''' <summary>
''' The calendar's own hover tip: a small box with one text, placed by R_CalendarStatus. It paints
''' only while ShouldRender is set.
''' </summary>
Friend Class EventToolTip
    Inherits Control

    Private Const PADDING_SIZE As Integer = 4

    Public Sub New()
        Me.Visible = False
        Me.BackColor = SystemColors.Info
        Me.ForeColor = SystemColors.InfoText
        Me.Font = New Font("Arial", 9)
        Me.DoubleBuffered = True
    End Sub

    Public Property EventToolTipText As String
    Public Property ShouldRender As Boolean

    ''' <summary>
    ''' Sizes the tip to its text plus padding and returns that size.
    ''' </summary>
    Public Function CalculateSize() As Size
        Using loGraphics As Graphics = Me.CreateGraphics()
            Dim loTextSize As SizeF = loGraphics.MeasureString(If(EventToolTipText, ""), Me.Font)
            Me.Size = New Size(CInt(Math.Ceiling(loTextSize.Width)) + 2 * PADDING_SIZE, CInt(Math.Ceiling(loTextSize.Height)) + 2 * PADDING_SIZE)
        End Using
        Return Me.Size
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Not ShouldRender Then
            Return
        End If
        e.Graphics.DrawRectangle(SystemPens.InfoText, 0, 0, Me.Width - 1, Me.Height - 1)
        Using loBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(If(EventToolTipText, ""), Me.Font, loBrush, PADDING_SIZE, PADDING_SIZE)
        End Using
    End Sub

End Class
End Namespace
