Imports System.Drawing
Imports System.Windows.Forms

Public Module ScreenHelper
    Private screenCount As Integer = 0
    Private cachedBounds As Rectangle = Rectangle.Empty

    ''' <summary>
    ''' Gets the AllScreenBounds rectangle
    ''' </summary>
    Public Function GetAllScreenBounds() As Rectangle
        If screenCount = Screen.AllScreens.Length AndAlso cachedBounds <> Rectangle.Empty Then
            Return cachedBounds
        End If

        ' Starting from Rectangle.Empty keeps 0,0 inside the result, so it always includes the
        ' primary screen's top-left. Example: screens at -1920,0,1920,1080 and 0,0,2560,1440 give
        ' -1920,0,4480,1440.
        Dim AllScreenBounds As Rectangle = Rectangle.Empty
        For Each scr As Screen In Screen.AllScreens
            If scr.Bounds.Left < AllScreenBounds.Left Then
                ' Rectangle stores X and Width, so moving X alone would shift the right edge; the
                ' old right is kept to recompute Width.
                Dim oldRight As Integer = AllScreenBounds.Right
                AllScreenBounds.X = scr.Bounds.Left
                AllScreenBounds.Width = oldRight - AllScreenBounds.X
            End If

            If scr.Bounds.Top < AllScreenBounds.Top Then
                ' Same as for the left edge: keep the old bottom so moving Y does not shift it.
                Dim oldBottom As Integer = AllScreenBounds.Bottom
                AllScreenBounds.Y = scr.Bounds.Top
                AllScreenBounds.Height = oldBottom - AllScreenBounds.Y
            End If

            If AllScreenBounds.Right < scr.Bounds.Right Then
                AllScreenBounds.Width = scr.Bounds.Right - AllScreenBounds.Left
            End If

            If AllScreenBounds.Bottom < scr.Bounds.Bottom Then
                AllScreenBounds.Height = scr.Bounds.Bottom - AllScreenBounds.Top
            End If
        Next

        cachedBounds = AllScreenBounds
        Return cachedBounds
    End Function

    ''' <summary>
    ''' Converts screen reference point to client (based at primary screen) reference point.
    ''' </summary>
    ''' <param name="pt">A point in the screen reference.</param>
    ''' <returns>A point in the client reference.</returns>
    Public Function AllScreenToClient(pt As Point) As Point
        Dim rt As Rectangle = GetAllScreenBounds()
        ' Subtracting the desktop's top-left makes it 0,0. Point is a structure passed by value,
        ' so the caller's point is not changed.
        pt.Offset(0 - rt.Left, 0 - rt.Top)
        Return pt
    End Function

    ''' <summary>
    ''' Converts screen reference rectangle to client (based at primary screen) reference rectangle.
    ''' </summary>
    ''' <param name="rect">Rectangle to convert from.</param>
    ''' <returns>Rectangle to convert to.</returns>
    Public Function AllScreenToClient(rect As Rectangle) As Rectangle
        Dim rt As Rectangle = GetAllScreenBounds()
        rect.Offset(0 - rt.Left, 0 - rt.Top)
        Return rect
    End Function

    ''' <summary>
    ''' Converts client (based at primary screen) reference point to screen reference point.
    ''' </summary>
    ''' <param name="pt">A point in the client reference.</param>
    ''' <returns>A point in the screen reference.</returns>
    Public Function ClientToAllScreen(pt As Point) As Point
        Dim rt As Rectangle = GetAllScreenBounds()
        ' Reverses AllScreenToClient by adding the desktop's top-left back.
        pt.Offset(rt.Left, rt.Top)
        Return pt
    End Function

    ''' <summary>
    ''' Converts client (based at primary screen) reference rectangle to screen reference rectangle.
    ''' </summary>
    ''' <param name="rect">Rectangle to convert from.</param>
    ''' <returns>Rectangle to convert to.</returns>
    Public Function ClientToAllScreen(rect As Rectangle) As Rectangle
        Dim rt As Rectangle = GetAllScreenBounds()
        rect.Offset(rt.Left, rt.Top)
        Return rect
    End Function

    ''' <summary>
    ''' Gets the screen bounds that contains the specified control.
    ''' </summary>
    ''' <param name="ctrl">The control to check against.</param>
    ''' <param name="client">Specify whether the rectangle is client relative or not.</param>
    ''' <returns>Client relative (if specified client = true) or screen relative screen bounds that contains specified control.</returns>
    Public Function GetControlInsideScreenBounds(ctrl As Control, client As Boolean) As Rectangle
        Dim retVal As Rectangle
        Dim rslt As Rectangle
        'MUST NOT SWITCH BETWEEN FROM CONTROL, FROM HANDLE, AS THESE ARE NOT REFERRING TO THE SAME SCREEN !
        If ctrl IsNot Nothing AndAlso ctrl.IsHandleCreated Then
            ' Without a created handle the control has no screen position, so the primary screen
            ' is used instead.
            rslt = Screen.FromControl(ctrl).Bounds
        Else
            rslt = Screen.PrimaryScreen.Bounds
        End If
        If client Then
            ' Offsets by the whole-desktop origin, not by the found screen's own origin.
            retVal = AllScreenToClient(rslt) 'client relative screen bounds
        Else
            retVal = rslt
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Finds screen by its device name
    ''' </summary>
    ''' <returns>null if not found</returns>
    Public Function GetScreenByDeviceName(deviceName As String) As Screen
        ' Returns Nothing for null or empty names without scanning the screens.
        Dim shouldCheck As Boolean = Not String.IsNullOrEmpty(deviceName)
        If Not shouldCheck Then
            Return Nothing
        End If

        Dim screens As Screen() = Screen.AllScreens
        Dim screensLength As Integer = screens.Length
        For i As Integer = 0 To screensLength - 1
            Dim scr As Screen = screens(i)
            Dim isCorrectScreen As Boolean = scr.DeviceName = deviceName
            If isCorrectScreen Then
                Return scr
            End If
        Next

        Return Nothing
    End Function
End Module
