' Draws a drop shadow as a separate layered window behind an owner form, larger than the owner by
' a fixed margin on each side. The constructor hooks the owner's move, resize and visibility
' events, then renders once. Afterwards a move only repositions the shadow, a resize resizes and
' re-renders it, and visibility is copied from the owner. Rendering paints a shadow image onto an
' alpha bitmap and passes it to the inherited UpdateLayeredWindow.
Imports System.Drawing.Drawing2D

Public Class FormSkinShadowEffect
    Inherits FormSkinLayered

#Region ""
    ''' <summary>
    ''' 投下阴影的窗体
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Owner As FormSkinShadow

    ''' <summary>
    ''' 阴影区域大小(四周)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShadowMargin As Padding
#End Region

    Public Sub New(ByVal owner As FormSkinShadow)
        InitializeComponent()
        m_Owner = owner
        ' A 10-pixel margin all round means a 300x200 owner at (100,100) gets a 320x220 shadow at
        ' (90,90).
        m_ShadowMargin = New Padding(10)
        ' CreateShadow sizes the window from the owner before the first render, which checks that
        ' size.
        CreateShadow()
        UpdateWindow()
    End Sub

#Region ""
    ''' <summary>
    ''' 创建影子窗口
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateShadow()
        ' With no owner, no handlers are attached and the window keeps its default size and
        ' position.
        If m_Owner Is Nothing Then
            Return
        End If

        AddHandler Me.Shown, AddressOf Me_Shown

        AddHandler m_Owner.LocationChanged, AddressOf Owner_LocationChanged

        AddHandler m_Owner.Resize, AddressOf Owner_Resize

        AddHandler m_Owner.VisibleChanged, AddressOf Owner_VisibleChanged

        Me.Visible = m_Owner.Visible
        Me.Width = m_Owner.Width + m_ShadowMargin.Horizontal
        Me.Height = m_Owner.Height + m_ShadowMargin.Vertical
        Me.Location = New Point(m_Owner.Left - m_ShadowMargin.Left, m_Owner.Top - m_ShadowMargin.Top)
        Me.TopMost = m_Owner.TopMost
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' 更新时调用过程 (生成位图, 并且写入到内存DC中)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateWindow()
        If m_Owner IsNot Nothing AndAlso Me.Width > 0 AndAlso Me.Height > 0 Then
            ' Any failure while rendering is swallowed, leaving the previously drawn image in
            ' place.
            Try
                ' The bitmap size comes from the owner plus margins, the same formula Owner_Resize
                ' applies to this window.
                Using shadowMap As New Bitmap(m_Owner.Width + m_ShadowMargin.Horizontal, m_Owner.Height + m_ShadowMargin.Vertical)

                    ' UpdateLayeredWindow needs per-pixel alpha, so rendering stops if the bitmap
                    ' format lacks it.
                    If Not Bitmap.IsCanonicalPixelFormat(shadowMap.PixelFormat) OrElse Not Bitmap.IsAlphaPixelFormat(shadowMap.PixelFormat) Then
                        Return
                    End If

                    Using g As Graphics = Graphics.FromImage(shadowMap)
                        g.SmoothingMode = SmoothingMode.HighQuality
                        g.PixelOffsetMode = PixelOffsetMode.HighQuality

                        ' The second Rectangle carries the four margin widths, not a position and
                        ' size.
                        BorderImageRenderer.DrawBorderWithLargeCorners(g, My.Resources.Shadow, New Rectangle(0, 0, shadowMap.Width, shadowMap.Height), New Rectangle(m_ShadowMargin.Left, m_ShadowMargin.Top, m_ShadowMargin.Right, m_ShadowMargin.Bottom), 8)

                        UpdateLayeredWindow(shadowMap)
                    End Using
                End Using
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' 加载时调用过程
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' 定位更改时
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Me_Shown(ByVal sender As Object, ByVal e As EventArgs)
        ' Re-applies the owner offset once shown, the same formula used when the owner moves.
        Me.Location = New Point(m_Owner.Left - m_ShadowMargin.Left, m_Owner.Top - m_ShadowMargin.Top)
    End Sub
    Private Sub Owner_LocationChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.Location = New Point(m_Owner.Left - m_ShadowMargin.Left, m_Owner.Top - m_ShadowMargin.Top)
    End Sub
    Private Sub Owner_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Me.Width = m_Owner.Width + m_ShadowMargin.Horizontal
        Me.Height = m_Owner.Height + m_ShadowMargin.Vertical
        ' Only a resize re-renders, because the bitmap depends on size but not on position.
        UpdateWindow()
    End Sub
    Private Sub Owner_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.Visible = m_Owner.Visible
    End Sub
#End Region

End Class
