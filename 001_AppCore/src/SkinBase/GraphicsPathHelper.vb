Imports System.Drawing.Drawing2D

Namespace SkinBase
    Public NotInheritable Class GraphicsPathHelper

        ''' <summary>
        ''' A rectangle whose corners named by style are arcs of the given diameter (the arc's width
        ''' and height, so a corner's radius is half of it). A diameter of 0 or style None gives the
        ''' plain rectangle. With correction the right and bottom edges move in by one pixel, so the
        ''' outline lies on the rectangle's last pixels instead of just outside them.
        ''' </summary>
        Public Shared Function CreatePath(ByVal rect As Rectangle, ByVal diameter As Integer, ByVal style As RoundStyle, ByVal correction As Boolean) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim fix As Integer = If(correction, 1, 0)
            Dim right As Integer = rect.Right - fix
            Dim bottom As Integer = rect.Bottom - fix

            If diameter <= 0 OrElse style = RoundStyle.None Then
                path.AddRectangle(New Rectangle(rect.X, rect.Y, rect.Width - fix, rect.Height - fix))
                Return path
            End If

            If (style And RoundStyle.TopLeft) <> 0 Then
                path.AddArc(rect.X, rect.Y, diameter, diameter, 180, 90)
            Else
                path.AddLine(rect.X, rect.Y, rect.X, rect.Y)
            End If
            If (style And RoundStyle.TopRight) <> 0 Then
                path.AddArc(right - diameter, rect.Y, diameter, diameter, 270, 90)
            Else
                path.AddLine(right, rect.Y, right, rect.Y)
            End If
            If (style And RoundStyle.BottomRight) <> 0 Then
                path.AddArc(right - diameter, bottom - diameter, diameter, diameter, 0, 90)
            Else
                path.AddLine(right, bottom, right, bottom)
            End If
            If (style And RoundStyle.BottomLeft) <> 0 Then
                path.AddArc(rect.X, bottom - diameter, diameter, diameter, 90, 90)
            Else
                path.AddLine(rect.X, bottom, rect.X, bottom)
            End If
            path.CloseFigure()
            Return path
        End Function

    End Class
End Namespace
