' Draws a drop shadow as a separate, larger window around a shadowed form, offset by a padding of
' 8 on each side. The constructor records the target, makes it the owner, registers this window's
' handle in a shared list and hooks the target's move, resize and visibility events so the shadow
' follows it. Rendering picks a bitmap by style and paints it as a border into the padding band.
' Closing removes the handle from the shared list.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace FormsBase

    Public Class FormShadowEffect

        '实现原理：
        '新建两个窗体：FormShadow和FormShaowed
        'FormShadow用于创建阴影效果，FormShaowed是真正的窗体
        'FormShadow窗体大于FormShaowed窗体，且它的ALPHA渐变覆盖在FormShaowed窗体的周围。从而产生阴影效果
        Private shadowedForm As FormShadowed
        ''' <summary>
        ''' Width of the shadow band on each side. Every bounds calculation subtracts Left/Top from
        ''' the target's position and adds Horizontal/Vertical to its size, so a 400x300 form at
        ''' (100,50) gets a 416x316 shadow at (92,42).
        ''' </summary>
        Private shadowPadding As Padding
        Private shadowStyleValue As FormShadowStyle

        Public Sub New(ByVal shadowed As FormShadowed)
            InitializeComponent()
            shadowedForm = shadowed
            shadowPadding = New Padding(8)
            Me.Owner = shadowed
            ' Reading Handle creates the window handle here, so the shared list holds it before
            ' any hooked event can fire.
            AddShadowHandle(Me.Handle)
            CreateLink()
        End Sub

        Public Property ShadowStyle() As FormShadowStyle
            Get
                Return shadowStyleValue
            End Get
            Set(ByVal value As FormShadowStyle)
                ' An unchanged style returns early, so it causes no redraw.
                If shadowStyleValue = value Then Return

                shadowStyleValue = value
                Me.UpdateWindowShow()
            End Set
        End Property

#Region "自绘窗体句柄缓存"
        ''' <summary>
        ''' Shared by all instances and guarded by handlesLock, so any code can ask IsSelfShadowForm
        ''' whether a handle belongs to one of these shadow windows.
        ''' </summary>
        Private Shared shadowHandles As New List(Of IntPtr)
        Private Shared handlesLock As New [Object]()

        Private Shared Sub AddShadowHandle(ByVal handle As IntPtr)
            SyncLock handlesLock
                shadowHandles.Add(handle)
            End SyncLock
        End Sub

        Public Shared Function IsSelfShadowForm(ByVal handle As IntPtr) As Boolean
            Dim r As Boolean = False
            SyncLock handlesLock
                r = shadowHandles.Contains(handle)
            End SyncLock
            Return r
        End Function
#End Region
        Private Sub CreateLink()
            ' With no target, no events are hooked and the shadow never follows anything.
            If Me.shadowedForm Is Nothing Then
                Return
            End If
            AddHandler Me.Shown, New EventHandler(AddressOf Me.ShadowEffectShown)
            AddHandler Me.shadowedForm.LocationChanged, New EventHandler(AddressOf Me.ShadowFormLocationChanged)
            AddHandler Me.shadowedForm.Resize, New EventHandler(AddressOf Me.ShadowFormResize)
            AddHandler Me.shadowedForm.VisibleChanged, New EventHandler(AddressOf Me.ShadowFormVisibleChanged)
            ' TopMost is copied only once here; later visibility changes are followed by the
            ' handler below, TopMost changes are not.
            Me.Visible = Me.shadowedForm.Visible
            Me.TopMost = Me.shadowedForm.TopMost

        End Sub

        Private Sub ShadowEffectShown(ByVal sender As [Object], ByVal e As EventArgs)
            Me.Visible = shadowedForm.Visible
            ' Uses the same offset as the location handler; size is not set here but comes from
            ' OnLoad or a later resize.
            Me.Location = New Point(shadowedForm.Left - shadowPadding.Left, shadowedForm.Top - shadowPadding.Top)

        End Sub

        Private Sub ShadowFormLocationChanged(ByVal sender As [Object], ByVal e As EventArgs)
            Me.Location = New Point(shadowedForm.Left - shadowPadding.Left, shadowedForm.Top - shadowPadding.Top)

        End Sub

        Private Sub ShadowFormResize(ByVal sender As [Object], ByVal e As EventArgs)
            ' Only the size changes here; a resize that also moves the top-left edge relies on
            ' LocationChanged to reposition.
            Me.Size = New Size(shadowedForm.Width + shadowPadding.Horizontal, shadowedForm.Height + shadowPadding.Vertical)

        End Sub

        Private Sub ShadowFormVisibleChanged(ByVal sender As [Object], ByVal e As EventArgs)
            Me.Visible = shadowedForm.Visible

        End Sub
        Protected Overrides Sub DrawOnBitmapBuffer(ByVal bitmap As Bitmap)
            Using g As Graphics = Graphics.FromImage(bitmap)
                ' Clearing to transparent leaves every pixel the border does not paint fully
                ' clear, including the interior over the target.
                g.Clear(Color.Transparent)
                Dim shadowBack As Bitmap = Nothing
                If ShadowStyle <> FormShadowStyle.None Then
                    shadowBack = GetShadowImage()
                    If shadowBack IsNot Nothing Then
                        ' The padding goes in as a rectangle of left, top, right and bottom band
                        ' widths, not a real area, together with the target's and the shadow
                        ' style's corner radii.
                        BorderImageRenderer.DrawBorderWithInnerCorners(g, shadowBack, New Rectangle(0, 0, bitmap.Width, bitmap.Height), New Rectangle(shadowPadding.Left, shadowPadding.Top, shadowPadding.Right, shadowPadding.Bottom), shadowedForm.CornerRadius, GetShadowCornerRadius())
                    End If
                End If
            End Using
        End Sub

        Private Function GetShadowImage() As Bitmap
            Dim shadowBack As Bitmap = Nothing
            Select Case ShadowStyle
                Case FormShadowStyle.RoundGray
                    shadowBack = My.Resources.Shadow_gray_round
                Case FormShadowStyle.RectGray
                    shadowBack = My.Resources.Shadow_gray
                Case FormShadowStyle.RectBlue
                    shadowBack = My.Resources.Shadow_blue
                ' None and any unlisted style give Nothing, which DrawOnBitmapBuffer then skips.
                Case Else
                    shadowBack = Nothing
            End Select
            Return shadowBack
        End Function
        Private Function GetShadowCornerRadius() As Integer
            Dim cornerRadius As Integer
            ' RoundGray gets radius 0, every other style 6.
            Dim roundMode As Boolean = ShadowStyle = FormShadowStyle.RoundGray
            If roundMode Then
                cornerRadius = 0
            Else
                cornerRadius = 6
            End If
            Return cornerRadius
        End Function

        Protected Overrides Sub OnClosed(ByVal e As EventArgs)
            MyBase.OnClosed(e)
            RemoveShadowHandle(Me.Handle)
        End Sub
        Private Shared Sub RemoveShadowHandle(ByVal handle As IntPtr)
            SyncLock handlesLock
                shadowHandles.Remove(handle)
            End SyncLock
        End Sub
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' The constructor always sets Owner, so this sets position and size together before
            ' the first show.
            If Me.Owner IsNot Nothing Then
                Me.Bounds = New Rectangle(shadowedForm.Left - shadowPadding.Left, shadowedForm.Top - shadowPadding.Top, shadowedForm.Width + shadowPadding.Horizontal, shadowedForm.Height + shadowPadding.Vertical)
            End If
        End Sub
    End Class
End Namespace
