' Keeps the form's window region shaped by RoundStyle and pairs the form with a separate
' FormSkinShadowEffect window. The effect is created the first time the form becomes visible
' outside design mode. It then follows the form's activation, TopMost flag, window state and
' DisableUserClose setting, and is closed and released when the form closes. The region is rebuilt
' on control creation, on resize and whenever RoundStyle changes.
Partial Public Class FormSkinShadow
    Inherits FormSkinBase

    Private Effect As FormSkinShadowEffect

#Region "窗体属性"

    Private _RoundStyle As SkinBase.RoundStyle

    Protected Property RoundStyle() As SkinBase.RoundStyle
        Get
            Return _RoundStyle
        End Get
        Set(value As SkinBase.RoundStyle)
            ' Rebuilds the region only on a real change, so setting the same style does no work.
            If _RoundStyle <> value Then
                _RoundStyle = value
                UpdateRegion()
            End If
        End Set
    End Property

#End Region

#Region "Composited"

    Protected Sub SetComposited(composited As Boolean)
        Const WS_EX_COMPOSITED As Integer = &H2000000
        Const GWL_EXSTYLE As Integer = -20
        Dim exStyle As Integer

        exStyle = SkinBase.Win32.GetWindowLong(Handle, GWL_EXSTYLE)
        If (composited) Then
            ' Only the WS_EX_COMPOSITED bit is set or cleared; the other extended style bits are
            ' written back unchanged.
            exStyle = exStyle Or WS_EX_COMPOSITED
        Else
            exStyle = exStyle And Not WS_EX_COMPOSITED
        End If

        SkinBase.Win32.SetWindowLong(Handle, GWL_EXSTYLE, exStyle)
    End Sub

#End Region

#Region "UpdateRegion"

    Protected Overridable Sub UpdateRegion()
        Using gp = SkinBase.GraphicsPathHelper.CreatePath(New Rectangle(Point.Empty, Size), 2, RoundStyle, True)
            Dim r As New Region(gp)
            ' Widening the path with a one-pixel pen and uniting it keeps the pixels along the
            ' outline inside the region, so the edge is not clipped.
            gp.Widen(Pens.White)
            r.Union(gp)
            Region = r
        End Using
    End Sub

#End Region

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        If Effect IsNot Nothing Then
            Effect.DoClose()
            Effect = Nothing
        End If
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        If Effect IsNot Nothing Then Effect.Show()
    End Sub

    Protected Overrides Sub OnDeactivate(e As EventArgs)
        MyBase.OnDeactivate(e)
        If Effect IsNot Nothing Then Effect.TopMost = TopMost
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        UpdateRegion()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        UpdateRegion()
        ' The effect shows only in the Normal state and is hidden while the form is minimized or
        ' maximized.
        If Effect IsNot Nothing Then Effect.Visible = (WindowState = FormWindowState.Normal)
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        If Visible AndAlso Not DesignMode Then
            If Effect Is Nothing Then
                Effect = New FormSkinShadowEffect(Me) With {.DisableUserClose = DisableUserClose}
                ' The handler is attached only when the effect is first created, so it is never
                ' added twice.
                AddHandler EnableSafeCloseChanged, Sub(sender As Object, args As EventArgs) If Effect IsNot Nothing Then Effect.DisableUserClose = DisableUserClose
            End If

            Effect.TopMost = TopMost
            Effect.Show()
        End If

        MyBase.OnVisibleChanged(e)
    End Sub

End Class
