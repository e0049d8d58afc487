' Clips the form to a rounded-corner region and, once shown at run time, attaches a
' FormShadowEffect companion that follows the form's state. RoundStyle and CornerRadius feed the
' region rebuild, which runs on control creation, on resize and on style change. The style also
' picks the shadow's look: Glossy for square corners, Flat otherwise. The shadow is hidden outside
' Normal window state and copies the base DisableUserClose flag whenever EnableSafeCloseChanged
' fires. On close it is hidden before base handling, then closed and released.
Imports System.Drawing.Drawing2D
Imports AppCore.SkinBase

Namespace FormsBase
Public Class FormShadowed

    Private shadow As FormShadowEffect
    Private _roundStyle As RoundStyle
    Private _cornerRadius As Integer

    Public Property CornerRadius() As Integer
        Get
            Return Me._cornerRadius
        End Get
        Protected Set(ByVal value As Integer)
            Me._cornerRadius = value
        End Set
    End Property

    Protected Property RoundStyle() As RoundStyle
        Get
            Return _roundStyle
        End Get
        Set(ByVal value As RoundStyle)
            ' An unchanged style returns early, skipping the region rebuild and the shadow update.
            If _roundStyle = value Then
                Return
            End If
            _roundStyle = value
            RoundFormCorners()
            If shadow IsNot Nothing Then
                ' Before first show there is no shadow yet; OnShown applies the same style rule
                ' when it creates one.
                shadow.ShadowStyle = If(RoundStyle = RoundStyle.None, FormShadowStyle.Glossy, FormShadowStyle.Flat)
            End If
        End Set
    End Property

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        If shadow IsNot Nothing Then
            shadow.Hide()
        End If
        MyBase.OnClosed(e)
        If shadow IsNot Nothing Then
            shadow.DoClose()
            shadow = Nothing
        End If
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        RoundFormCorners()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        RoundFormCorners()
        If shadow IsNot Nothing Then
            shadow.Visible = (Me.WindowState = FormWindowState.Normal)
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Checking for an existing shadow stops a second one being created, and the DesignMode
        ' check keeps the designer from creating one at all.
        If Not MyBase.DesignMode AndAlso shadow Is Nothing Then
            shadow = New FormShadowEffect(Me)
            shadow.DisableUserClose = MyBase.DisableUserClose
            shadow.ShadowStyle = If(RoundStyle = RoundStyle.None, FormShadowStyle.Glossy, FormShadowStyle.Flat)
            AddHandler EnableSafeCloseChanged, AddressOf Shadow_EnableSafeCloseChanged
        End If
    End Sub

    Private Sub RoundFormCorners()
        ' CreatePath gets the doubled radius, so a CornerRadius of 8 is passed as 16.
        Using path As GraphicsPath = GraphicsPathHelper.CreatePath(New Rectangle(Point.Empty, Size), CornerRadius * 2, RoundStyle, True)
            Dim formRegion As New Region(path)
            ' Widening with a one-pixel white pen and joining the outline to the region enlarges
            ' the region slightly, so pixels along the path's edge are not clipped.
            path.Widen(Pens.White)
            formRegion.Union(path)
            Me.Region = formRegion
        End Using
    End Sub

    ''' <summary>
    ''' Calls made before the shadow exists are dropped, and a later RoundStyle change overwrites
    ''' this style.
    ''' </summary>
    Protected Sub SetShadowStyle(ByVal style As FormShadowStyle)
        If shadow Is Nothing Then
            Return
        End If
        shadow.ShadowStyle = style
    End Sub

    Private Sub Shadow_EnableSafeCloseChanged(ByVal sender As Object, ByVal e As EventArgs)
        If shadow IsNot Nothing Then shadow.DisableUserClose = MyBase.DisableUserClose
    End Sub

End Class
End Namespace
