' Builds closed GraphicsPath outlines of rectangles in which the chosen corners are rounded with
' quarter arcs and the others stay square. One full overload does all the drawing. The other
' overloads unpack a Rectangle or supply defaults, namely all corners and a radius of 5, and then
' chain to it. The outline runs clockwise from the top-left corner.
Imports System.Drawing.Drawing2D

Namespace R_GolfCalendar
Friend MustInherit Class RoundedRectangle
    ''' <summary>
    ''' Bit-mask values that callers combine with Or, for example TopLeft Or BottomRight; All is 15,
    ''' the four bits together.
    ''' </summary>
    <Flags()> _
    Public Enum RectangleCorners
        [None] = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
        All = 15
    End Enum

    ''' <summary>
    ''' Each corner is either an arc in a box of twice the radius or two lines that meet at the
    ''' corner point. For example, x=0, y=0, width=100, height=40 and radius 5 give right=100 and
    ''' bottom=40. The top-left arc then sits in the box (0,0,10,10), sweeping 90 degrees from 180.
    ''' The top side runs from (5,0) to (95,0).
    ''' </summary>
    Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer,
        radius As Integer, ByVal corners As RectangleCorners) As GraphicsPath
        '/ calculate right and bottom
        Dim right As Integer = x + width
        Dim bottom As Integer = y + height

        '/ make the radii into diameters
        Dim xRadius As Integer = radius
        Dim yRadius As Integer = radius
        Dim xDiameter As Integer = xRadius * 2
        Dim yDiameter As Integer = yRadius * 2

        Dim path As GraphicsPath = New GraphicsPath

        path.StartFigure()

        '/ top left corner
        If (corners And RectangleCorners.TopLeft) = RectangleCorners.TopLeft Then
            ' The test keeps only that corner's bit, so any other flags in the mask do not affect
            ' this choice.
            path.AddArc(x, y, xDiameter, yDiameter, 180, 90)
        Else
            ' The square corner is drawn as two legs of one radius each, so the path ends at
            ' x+radius, exactly where the top side starts.
            path.AddLine(x, y + yRadius, x, y)
            path.AddLine(x, y, x + xRadius, y)
        End If

        '/ top side
        path.AddLine(x + xRadius, y, right - xRadius, y)

        '/ top right corner
        If (corners And RectangleCorners.TopRight) = RectangleCorners.TopRight Then
            ' Starts at 270 degrees, the top of the arc box, and sweeps to its right edge.
            path.AddArc(right - xDiameter, y, xDiameter, yDiameter, 270, 90)
        Else
            path.AddLine(right - xRadius, y, right, y)
            path.AddLine(right, y, right, y + yRadius)
        End If

        '/ right side
        path.AddLine(right, y + yRadius, right, bottom - yRadius)

        '/ bottom right corner
        If (corners And RectangleCorners.BottomRight) = RectangleCorners.BottomRight Then
            path.AddArc(right - xDiameter, bottom - yDiameter, xDiameter, yDiameter, 0, 90)
        Else
            path.AddLine(right, bottom - yRadius, right, bottom)
            path.AddLine(right, bottom, right - xRadius, bottom)
        End If

        '/ bottom side
        path.AddLine(right - xRadius, bottom, x + xRadius, bottom)

        '/ bottom left corner
        If (corners And RectangleCorners.BottomLeft) = RectangleCorners.BottomLeft Then
            path.AddArc(x, bottom - yDiameter, xDiameter, yDiameter, 90, 90)
        Else
            path.AddLine(x + xRadius, bottom, x, bottom)
            path.AddLine(x, bottom, x, bottom - yRadius)
        End If

        '/ left side
        path.AddLine(x, bottom - yRadius, x, y + yRadius)

        ' Joins the end of the left side back to the first point of the figure.
        path.CloseFigure()

        Return path
    End Function

    Public Shared Function Create(rect As Rectangle, radius As Integer, c As RectangleCorners) As GraphicsPath
        Return RoundedRectangle.Create(rect.X, rect.Y, rect.Width, rect.Height, radius, c)
    End Function

    Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer) As GraphicsPath
        Return RoundedRectangle.Create(x, y, width, height, radius, RectangleCorners.All)
    End Function

    Public Shared Function Create(rect As Rectangle, radius As Integer) As GraphicsPath
        Return RoundedRectangle.Create(rect.X, rect.Y, rect.Width, rect.Height, radius)
    End Function

    Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer) As GraphicsPath
        ' Default radius of 5 when none is given.
        Return RoundedRectangle.Create(x, y, width, height, 5)
    End Function

    Public Shared Function Create(rect As Rectangle) As GraphicsPath
        Return RoundedRectangle.Create(rect.X, rect.Y, rect.Width, rect.Height)
    End Function
End Class

End Namespace
