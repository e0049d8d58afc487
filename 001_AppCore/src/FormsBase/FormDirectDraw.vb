Imports System.Drawing.Imaging

Namespace FormsBase

    ''' <summary>
    ''' A layered form that paints itself from a 32bpp ARGB bitmap of its own size, drawn by
    ''' DrawOnBitmapBuffer and handed to UpdateLayeredWindow. It redraws when shown and resized.
    ''' </summary>
    Public Class FormDirectDraw
        Inherits FormSkinLayered

        Protected Overridable Sub DrawOnBitmapBuffer(ByVal bitmap As Bitmap)
        End Sub

        Public Sub UpdateWindowShow()
            ' A Bitmap cannot be created with a zero or negative size.
            If Me.Width <= 0 OrElse Me.Height <= 0 Then
                Return
            End If
            Try
                Using bmp As New Bitmap(Me.Width, Me.Height, PixelFormat.Format32bppArgb)
                    DrawOnBitmapBuffer(bmp)
                    UpdateLayeredWindow(bmp)
                End Using
            Catch
            End Try
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            UpdateWindowShow()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateWindowShow()
        End Sub
    End Class
End Namespace
