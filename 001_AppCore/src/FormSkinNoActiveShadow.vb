' A popup form that is shown without taking activation, clipped to a rounded region, and paired
' with a separate shadow window. ShowNoActive is the central show path: it sets the owner, shows
' the handle through Win32, creates the shadow on the first show, places the form, and then shows
' the shadow. Show and Visible require an Owner before they reach that path. Resizing rebuilds the
' region and shows or hides the shadow. Closing the form closes the shadow. Subclasses hook in
' through OnCreatingShadow, OnPaintShadow and RequireShadowMargin.
Imports System.Drawing.Drawing2D
Imports AppCore.SkinBase
Public Class FormSkinNoActiveShadow
    Inherits FormSkinBase
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp = MyBase.CreateParams
            ' The value is assigned, not ORed in, so it replaces every extended style bit that the
            ' base CreateParams had set.
            cp.ExStyle = &H8000088
            Return cp
        End Get
    End Property
    Public Enum LocationReference
        ''' <summary>
        ''' The top left corner of the shadow is at the specific location.
        ''' </summary>
        TopLeft
        ''' <summary>
        ''' The top center point of the shadow is at the specific location.
        ''' </summary>
        TopCenter
        ''' <summary>
        ''' The bottom center point of the shadow is at the specific location.
        ''' </summary>
        BottomCenter
        ''' <summary>
        ''' The bottom right corner of the shadow is at the specific location.
        ''' </summary>
        BottomRight
    End Enum
    ''' <summary>
    ''' LocRefer and LocValue anchor UpdateLocation. LocRefer defaults to TopLeft, which falls to
    ''' Case Else and puts the form's corner at LocValue.
    ''' </summary>
    Protected Property LocRefer As LocationReference
    Protected Property LocValue As Point
    Protected Property Radius As Integer
    Private shadow As FormSkinNoActiveShadowEffect
    ''' <summary>
    ''' The region is rebuilt only when the value actually changes.
    ''' </summary>
    Private _roundStyle As SkinBase.RoundStyle = SkinBase.RoundStyle.All
    Protected Property RoundStyle As SkinBase.RoundStyle
        Get
            Return _roundStyle
        End Get
        Set(ByVal value As SkinBase.RoundStyle)
            If _roundStyle <> value Then
                _roundStyle = value
                UpdatePaint()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Shadows only hides the base member, so code that reaches this form through a Form reference
    ''' uses the base Visible instead. Setting False hides only this form and does not touch the
    ''' shadow.
    ''' </summary>
    Public Shadows Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                MyBase.Visible = value
            Else
                If Me.Owner Is Nothing Then
                    Throw New InvalidOperationException("The Owner property must be set before the form is shown.")
                End If
                ShowNoActive(Me.Owner)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Keeps the shadow's DisableUserClose matching the form whenever the base raises
    ''' EnableSafeCloseChanged.
    ''' </summary>
    Private Sub OnEnableSafeCloseChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If shadow IsNot Nothing Then shadow.DisableUserClose = Me.DisableUserClose
    End Sub
    ''' <summary>
    ''' Creates the shadow window when it does not exist yet.
    ''' </summary>
    Private Sub SetShadow()
        ' OnCreatingShadow runs after the shadow exists, so overrides can call RequireShadowMargin
        ' there.
        If Not DesignMode AndAlso shadow Is Nothing Then
            shadow = New FormSkinNoActiveShadowEffect(Me)
            shadow.DisableUserClose = DisableUserClose
            AddHandler EnableSafeCloseChanged, AddressOf OnEnableSafeCloseChanged
            OnCreatingShadow()
        End If
    End Sub
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        MyBase.OnClosed(e)
        ' Clearing the reference lets a later show build a new shadow.
        If shadow IsNot Nothing Then
            shadow.DoClose()
            shadow = Nothing
        End If
    End Sub
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        UpdatePaint()
    End Sub
    Protected Overridable Sub OnCreatingShadow()

    End Sub
    Public Overridable Sub OnPaintShadow(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle)

    End Sub
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        UpdatePaint()
        ' The shadow shows only in the Normal state, so it is hidden while the form is minimized
        ' or maximized.
        If shadow IsNot Nothing Then shadow.Visible = Me.WindowState = Windows.Forms.FormWindowState.Normal
    End Sub
    ''' <summary>
    ''' Sets shadow margin.
    ''' </summary>
    Protected Sub RequireShadowMargin(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        ' Does nothing before the shadow exists, so calls made before the first show have no
        ' effect.
        If shadow IsNot Nothing Then
            shadow.RequireMargin(left, top, right, bottom)
        End If
    End Sub

    Protected Sub SetAutoClose()
        ' Each call registers another message filter.
        Application.AddMessageFilter(New PopupWindowHelperMessageFilter(Me))
    End Sub
    Private Sub UpdatePaint()
        ' Radius is read only here, so changing Radius alone leaves the current region in place.
        ' Uniting with the widened outline adds the edge pixels of the rounded border to the
        ' region.
        Using path As GraphicsPath = GraphicsPathHelper.CreatePath(New Rectangle(Point.Empty, Me.Size), Radius, RoundStyle, True)
            Dim formRegion As Region = New Region(path)
            path.Widen(Pens.White)
            formRegion.Union(path)
            Me.Region = formRegion
        End Using
    End Sub
    Public Overloads Sub Show()
        If Me.Owner Is Nothing Then
            Throw New InvalidOperationException("The Owner property must be set before the form is shown.")
        End If
        ShowNoActive(Me.Owner)
    End Sub
    Public Overloads Sub ShowAt(ByVal refer As LocationReference, ByVal val As Point, ByVal owner As Form)
        Me.LocRefer = refer
        Me.LocValue = val
        Me.UpdateLocation()
        ShowNoActive(owner)
    End Sub

    Public Overloads Sub ShowNoActive(Optional owner As Form = Nothing)
        Me.Owner = owner
        ' Reading Handle creates the window handle if it does not exist yet.
        Win32.ShowWindow(Me.Handle, 4)
        ' Location is recomputed only on the first show, because the offsets depend on the
        ' shadow's margins. Later moves need ShowAt.
        If Me.shadow Is Nothing AndAlso Not InDesigner Then
            Me.SetShadow()
            UpdateLocation()
        End If
        If shadow IsNot Nothing Then shadow.ShowNoActive()
    End Sub

    Protected Sub UpdateLocation()
        Select Case Me.LocRefer
            Case LocationReference.BottomRight
                ' Example: LocValue is (500,400), size is 200x100, ExtraMargin is zero, and
                ' ShadowSize has horizontal 10 and bottom 5. Then deltaX is 210 and deltaY is 105,
                ' so Location is (290,295).
                Dim deltaX As Integer = If(Me.shadow IsNot Nothing, Me.shadow.ExtraMargin.Horizontal + Me.shadow.ShadowSize.Horizontal + Me.Width, Me.Width)
                Dim deltaY As Integer = If(Me.shadow IsNot Nothing, Me.shadow.ExtraMargin.Bottom + Me.shadow.ShadowSize.Bottom + Me.Height, Me.Height)
                Me.Location = New Point(Me.LocValue.X - deltaX, Me.LocValue.Y - deltaY)
            Case LocationReference.TopCenter
                Dim deltaX As Integer = Me.Width
                ' TopCenter centers the form using integer division, so a width of 201 at X 300
                ' gives Left 200. The top is pushed down by the shadow's top extent.
                Dim deltaY As Integer = If(Me.shadow IsNot Nothing, Me.shadow.ExtraMargin.Top + Me.shadow.ShadowSize.Top, 0)
                Me.Location = New Point(Me.LocValue.X - deltaX \ 2, Me.LocValue.Y + deltaY)
            Case LocationReference.BottomCenter
                Dim deltaX As Integer = Me.Width
                Dim deltaY As Integer = If(Me.shadow IsNot Nothing, Me.shadow.ExtraMargin.Bottom + Me.shadow.ShadowSize.Bottom + Me.Height, Me.Height)
                Me.Location = New Point(Me.LocValue.X - deltaX \ 2, Me.LocValue.Y - deltaY)
            Case Else
                Me.Location = Me.LocValue
        End Select
    End Sub
End Class
