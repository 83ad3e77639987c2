''' <summary>
''' Double-buffered flow panel that also never scrolls a focused child into view.
''' </summary>
Public Class R_NonFlickerFlowLayOutPanel
    Inherits FlowLayoutPanel

    Public Sub New()
        Me.InitializeComponent()

        '' Set Optimized Double Buffer to reduce flickering
        Me.DoubleBuffered = True
        '' Redraw when resized
        Me.SetStyle(ControlStyles.UserPaint Or _
                    ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.ResizeRedraw Or _
                    ControlStyles.DoubleBuffer, True)

        ' Applies the style bits set above to the window that already exists.
        Me.UpdateStyles()
    End Sub

    ''' <summary>
    ''' Returning the current scroll origin keeps the panel from jumping when a child gets focus.
    ''' </summary>
    Protected Overrides Function ScrollToControl(activeControl As Control) As Point
        '' Stop any scroll to control which can occur

        Return Me.DisplayRectangle.Location
    End Function
End Class
