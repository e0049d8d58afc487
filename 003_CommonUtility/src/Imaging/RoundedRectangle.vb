Imports System.Drawing.Drawing2D

Namespace Imaging
    ''' <summary>
    ''' MustInherit stops direct instantiation. Every member is a shared factory method.
    ''' </summary>
    Public MustInherit Class RoundedRectangle

        ''' <summary>Describes which corners of a rectangle should be rounded.</summary>
        Public Enum RectangleCorners As Integer
            ''' <summary>
            ''' Each value is a separate bit, so corners combine with Or (TopLeft Or BottomRight =
            ''' 9). Each corner test below masks out one bit with And.
            ''' </summary>
            None = 0
            TopLeft = 1
            TopRight = 2
            BottomLeft = 4
            BottomRight = 8
            All = TopLeft Or TopRight Or BottomLeft Or BottomRight
        End Enum

        ''' <summary>Creates a graphics path for a rectangle with rounded corners.</summary>
        Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer, corners As RectangleCorners) As GraphicsPath
            ' Example: x=10, width=100, radius=5 gives xRight=110, xLeftInner=15, xRightInner=105,
            ' diameter=10 and xLeftArc=100. xLeftArc is the left side of the 10-wide box that
            ' holds the right-hand arcs.
            Dim xRight As Integer = x + width
            Dim yBottom As Integer = y + height
            Dim xRightInner As Integer = xRight - radius
            Dim yBottomInner As Integer = yBottom - radius
            Dim xLeftInner As Integer = x + radius
            Dim yTopInner As Integer = y + radius
            Dim diameter As Integer = radius * 2
            Dim xLeftArc As Integer = xRight - diameter
            Dim yBottomArc As Integer = yBottom - diameter

            ' The figure is traced clockwise from the top-left corner. Each piece starts where the
            ' previous one ended, so reordering the blocks would add stray connecting lines.
            Dim gp As GraphicsPath = New GraphicsPath
            gp.StartFigure()

            ' Top left corner.
            If (corners And RectangleCorners.TopLeft) = RectangleCorners.TopLeft Then
                ' GDI+ angles run clockwise from the positive x axis. Starting at 180 with a 90
                ' sweep goes from the left side up to the top and ends at (xLeftInner, y).
                gp.AddArc(x, y, diameter, diameter, 180, 90)
            Else
                ' A square corner is two lines through the corner point. They start and end at the
                ' same inner points an arc would, so the edges join the same way in both cases.
                gp.AddLine(x, yTopInner, x, y)
                gp.AddLine(x, y, xLeftInner, y)
            End If

            ' Top edge.
            gp.AddLine(xLeftInner, y, xRightInner, y)

            ' Top right corner.
            If (corners And RectangleCorners.TopRight) = RectangleCorners.TopRight Then
                gp.AddArc(xLeftArc, y, diameter, diameter, 270, 90)
            Else
                gp.AddLine(xRightInner, y, xRight, y)
                gp.AddLine(xRight, y, xRight, yTopInner)
            End If

            ' Right edge.
            gp.AddLine(xRight, yTopInner, xRight, yBottomInner)

            ' Bottom right corner.
            If (corners And RectangleCorners.BottomRight) = RectangleCorners.BottomRight Then
                gp.AddArc(xLeftArc, yBottomArc, diameter, diameter, 0, 90)
            Else
                gp.AddLine(xRight, yBottomInner, xRight, yBottom)
                gp.AddLine(xRight, yBottom, xRightInner, yBottom)
            End If

            ' Bottom edge.
            gp.AddLine(xRightInner, yBottom, xLeftInner, yBottom)

            ' Bottom left corner.
            If (corners And RectangleCorners.BottomLeft) = RectangleCorners.BottomLeft Then
                gp.AddArc(x, yBottomArc, diameter, diameter, 90, 90)
            Else
                gp.AddLine(xLeftInner, yBottom, x, yBottom)
                gp.AddLine(x, yBottom, x, yBottomInner)
            End If

            ' Left edge.
            gp.AddLine(x, yBottomInner, x, yTopInner)

            ' The left edge ends at yTopInner, where the figure began, so closing adds no extra
            ' visible segment.
            gp.CloseFigure()

            ' GraphicsPath is IDisposable, and the caller owns the returned path.
            Return gp
        End Function

        ''' <summary>Creates a graphics path for a rectangle with rounded corners.</summary>
        Public Shared Function Create(rect As Rectangle, radius As Integer, corners As RectangleCorners) As GraphicsPath
            Return Create(rect.X, rect.Y, rect.Width, rect.Height, radius, corners)
        End Function

        ''' <summary>Creates a graphics path for a rectangle with all rounded corners.</summary>
        Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer) As GraphicsPath
            Return Create(x, y, width, height, radius, RectangleCorners.All)
        End Function

        ''' <summary>Creates a graphics path for a rectangle with all rounded corners.</summary>
        Public Shared Function Create(rect As Rectangle, radius As Integer) As GraphicsPath
            Return Create(rect.X, rect.Y, rect.Width, rect.Height, radius)
        End Function

        ''' <summary>Creates a graphics path for a rectangle with rounded corners with a default corner radius of 5 pixels.</summary>
        Public Shared Function Create(x As Integer, y As Integer, width As Integer, height As Integer) As GraphicsPath
            ' The 5-pixel default also rounds all four corners.
            Return Create(x, y, width, height, 5)
        End Function

        ''' <summary>Creates a graphics path for a rectangle with rounded corners with a default of 5 pixels.</summary>
        Public Shared Function Create(rect As Rectangle) As GraphicsPath
            Return Create(rect.X, rect.Y, rect.Width, rect.Height)
        End Function

        ''' <summary>Creates a graphics path for a rectangle with 
        ''' rounded corners.</summary>
        Public Shared Function Create2(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer) As GraphicsPath
            ' Create the result path.
            Dim result As GraphicsPath =
            New GraphicsPath()

            ' Upper side.
            result.AddLine(x + radius, y, x + width - radius * 2, y)

            ' Upper right corner.
            result.AddArc(x + width - radius * 2, y, radius * 2, radius * 2, 270, 90)

            ' Right side.
            result.AddLine(x + width, y + radius, x + width, y + height - radius * 2)

            ' Lower right corner.
            result.AddArc(x + width - radius * 2, y + height - radius * 2, radius * 2, radius * 2, 0, 90)

            ' Lower side.
            result.AddLine(x + width - radius * 2, y + height, x + radius, y + height)

            ' Lower left corner.
            result.AddArc(x, y + height - radius * 2, radius * 2, radius * 2, 90, 90)

            ' Left side.
            result.AddLine(x, y + height - radius * 2, x, y + radius)

            ' Upper left corner.
            result.AddArc(x, y, radius * 2, radius * 2, 180, 90)

            ' Close the figure.
            result.CloseFigure()

            ' Unlike Create, this always rounds all four corners.
            Return result
        End Function

    End Class

End Namespace
