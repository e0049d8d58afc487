' A borderless layered window sits around an owner form and shows a shadow image drawn around it.
' The constructor stores the owner, hooks its move, resize and visibility events, and renders
' once. Those events then keep this window's bounds matched to the owner, pushed outward by the
' shadow size plus any extra margin. Rendering draws the shadow border from a resource bitmap,
' lets the owner paint on top, and pushes the result to the layered window. RequireMargin grows
' the extra margin so the window covers at least the space a caller asks for.
Imports System.Drawing.Drawing2D


''' <summary>
''' Provides a shadow effect for the no-active form.
''' </summary>
Public Class FormSkinNoActiveShadowEffect
    Inherits FormSkinLayered

    Private _owner As FormSkinNoActiveShadow
    ''' <summary>
    ''' The shadow is 5 pixels on each side by default, so with no extra margin the window is 10
    ''' pixels wider and taller than the owner.
    ''' </summary>
    Private _shadowSize As Padding = New Padding(5)
    Private _extraMargin As Padding

    Public Sub New(ByVal owner As FormSkinNoActiveShadow)
        InitializeComponent()
        _owner = owner
        UpdateOwner()
        UpdateContent()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' WS_EX_LAYERED, WS_EX_TOOLWINDOW, WS_EX_TRANSPARENT and WS_EX_TOPMOST
            cp.ExStyle = &H80000 Or &H80 Or &H20 Or &H8
            Return cp
        End Get
    End Property

    Public ReadOnly Property ExtraMargin() As Padding
        Get
            Return _extraMargin
        End Get
    End Property

    Public ReadOnly Property ShadowSize() As Padding
        Get
            Return _shadowSize
        End Get
    End Property

    Private Sub UpdateOwner()
        If (_owner Is Nothing) Then
            Return
        End If
        UpdateSize()
        UpdateLocation()
        Me.TopMost = _owner.TopMost
        AddHandler _owner.LocationChanged, Sub(sender As Object, e As EventArgs) UpdateLocation()
        AddHandler _owner.Resize, Sub(sender As Object, e As EventArgs)
                                      UpdateSize()
                                      UpdateContent()
                                  End Sub
        AddHandler _owner.VisibleChanged, Sub(sender As Object, e As EventArgs)
                                              UpdateLocation()
                                              If _owner.Visible Then
                                                  ShowNoActive()
                                                  Return
                                              End If
                                              Me.Hide()
                                          End Sub
    End Sub
    Private Sub UpdateSize()
        ' For example, an owner 300 wide with a 5+5 shadow and no extra margin gives a width of
        ' 310.
        Me.Width = _owner.Width + _shadowSize.Horizontal + _extraMargin.Horizontal
        Me.Height = _owner.Height + _shadowSize.Vertical + _extraMargin.Vertical
    End Sub
    Private Sub UpdateLocation()
        If _owner IsNot Nothing Then
            ' Shifting left and up by the left and top amounts places the owner exactly inside the
            ' shadow and margin band.
            Me.Location = New Point(_owner.Left - _shadowSize.Left - _extraMargin.Left, _owner.Top - _shadowSize.Top - _extraMargin.Top)
        End If
    End Sub
    Private Sub UpdateContent()
        If _owner Is Nothing OrElse Me.Width <= 0 OrElse Me.Height <= 0 Then
            Return
        End If
        Try
            ' This size leaves out the extra margin, so the shadow border hugs the owner while the
            ' margin area stays free for OnPaintShadow.
            Dim ownerSize As Size = New Size(_owner.Width + _shadowSize.Horizontal, _owner.Height + _shadowSize.Vertical)
            Using bmp As Bitmap = New Bitmap(Me.Width, Me.Height)
                ' If the bitmap format has no alpha channel, the method returns without updating,
                ' because the layered window is drawn from per-pixel alpha.
                If (Not Image.IsCanonicalPixelFormat(bmp.PixelFormat) OrElse Not Image.IsAlphaPixelFormat(bmp.PixelFormat)) Then
                    Return
                End If
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    BorderImageRenderer.DrawBorderWithLargeCorners(g, My.Resources.Shadow, New Rectangle(_extraMargin.Left, _extraMargin.Top, ownerSize.Width, ownerSize.Height), _
                       New Rectangle(_shadowSize.Left, _shadowSize.Top, _shadowSize.Right, _shadowSize.Bottom), 4)
                    _owner.OnPaintShadow(g, New Rectangle(0, 0, bmp.Width, bmp.Height))
                    Me.UpdateLayeredWindow(bmp)
                End Using
            End Using
        Catch
        End Try
    End Sub

    Public Sub ShowNoActive()
        ' SW_SHOWNOACTIVATE
        SkinBase.Win32.ShowWindow(Me.Handle, 4)
    End Sub

    Public Sub RequireMargin(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        ' The arguments are total space measured from the owner's edge, so subtracting the shadow
        ' size leaves only the margin beyond it. For example, a left of 12 with a shadow of 5
        ' gives an extra margin of 7, while a left of 3 is clamped to 0.
        Dim newMargin As Padding = New Padding(left - _shadowSize.Left, top - _shadowSize.Top, right - _shadowSize.Right, bottom - _shadowSize.Bottom)
        newMargin.Left = If(newMargin.Left < 0, 0, newMargin.Left)
        newMargin.Top = If(newMargin.Top < 0, 0, newMargin.Top)
        newMargin.Right = If(newMargin.Right < 0, 0, newMargin.Right)
        newMargin.Bottom = If(newMargin.Bottom < 0, 0, newMargin.Bottom)
        ' An unchanged margin skips the resize and the redraw.
        If newMargin = _extraMargin Then
            Return
        End If
        _extraMargin = newMargin
        UpdateSize()
        UpdateLocation()
        UpdateContent()
    End Sub


End Class
