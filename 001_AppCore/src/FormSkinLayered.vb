' Shows a bitmap as the window's content through the Win32 layered-window call, instead of normal
' painting. CreateParams adds extra extended-style bits when the handle is created. Callers pass a
' bitmap to UpdateLayeredWindow, which selects it into a memory DC compatible with the screen and
' pushes it at the form's current position and size. SetTransparent ORs the &H20 bit into the
' extended style of an existing handle.
Partial Public Class FormSkinLayered
    Inherits FormSkinBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The extra style bits are skipped in design mode, so the designer shows an ordinary
            ' form.
            If Not Me.DesignMode Then
                cp.ExStyle = cp.ExStyle Or &H80000 Or &H20
            End If
            Return cp
        End Get
    End Property

    Public Sub UpdateLayeredWindow(ByVal bitmap As Bitmap)


        If bitmap Is Nothing Then
            Return
        End If

        Dim dc As IntPtr

        Dim hBitmap As IntPtr

        Dim ptrcompatibleDC As IntPtr
        Dim OldhBitmap As IntPtr

        OldhBitmap = IntPtr.Zero

        dc = SkinBase.Win32.GetDC(IntPtr.Zero)
        hBitmap = IntPtr.Zero
        ptrcompatibleDC = SkinBase.Win32.CreateCompatibleDC(dc)

        Try

            Dim topPos As New SkinBase.Win32.Point(Me.Left, Me.Top)

            Dim windowSize As New SkinBase.Win32.Size(Me.Width, Me.Height)

            Dim blender As New SkinBase.Win32.BLENDFUNCTION()

            Dim pointSource As New SkinBase.Win32.Point(0, 0)

            ' GetHbitmap creates a GDI bitmap handle that must be freed. Selecting it into the
            ' memory DC makes it the source for the update.
            hBitmap = bitmap.GetHbitmap(Color.FromArgb(0))

            OldhBitmap = SkinBase.Win32.SelectObject(ptrcompatibleDC, hBitmap)

            blender.BlendOp = 0
            blender.SourceConstantAlpha = 255
            blender.AlphaFormat = 1
            blender.BlendFlags = 0

            SkinBase.Win32.UpdateLayeredWindow(Me.Handle, dc, topPos, windowSize, ptrcompatibleDC, pointSource, 0, blender, 2)
        Finally
            ' The DC's previous bitmap is restored before the handle is deleted, so a selected
            ' bitmap is never freed. The screen DC is released and the memory DC deleted even if
            ' the update throws.
            If hBitmap <> IntPtr.Zero Then
                SkinBase.Win32.SelectObject(ptrcompatibleDC, OldhBitmap)
                SkinBase.Win32.DeleteObject(hBitmap)
            End If

            SkinBase.Win32.ReleaseDC(IntPtr.Zero, dc)
            SkinBase.Win32.DeleteDC(ptrcompatibleDC)
        End Try
    End Sub




#Region "设置为窗体透明"
    Protected Sub SetTransparent()
        ' The index -20 is read and written back so existing extended bits are kept and only &H20
        ' is added.
        Dim exStyle As Integer = SkinBase.Win32.GetWindowLong(Me.Handle, -20)
        SkinBase.Win32.SetWindowLong(Me.Handle, -20, exStyle Or &H20)
    End Sub
#End Region
End Class
