''' <summary>
''' Shows an XFormWindowInfo with no owner through its own Show and checks that it lands centred in
''' the primary screen's working area, using a nested subclass that fixes the window's size first.
''' </summary>
Public Class WindowTests

    ''' <summary>Shows an XFormWindowInfo as the library's windows do, through its own Show.</summary>
    Private Class InfoWindow
        Inherits XFormWindowInfo

        Public Sub New(owner As CommWindowInfo)
            MyBase.New(owner)
            Size = New Size(200, 100)
            ' Starts at the origin, so a centred location afterwards shows that Show moved it.
            Location = New Point(0, 0)
        End Sub

        Public Sub ShowIt()
            Show()
        End Sub
    End Class

    <Fact>
    Public Sub AWindowWithoutAnOwnerIsCentredOnTheScreen()
        Using window As New InfoWindow(Nothing)
            window.ShowIt()
            Application.DoEvents()

            Dim area = Screen.PrimaryScreen.WorkingArea
            Assert.True(window.Visible)
            ' Integer division centres the 200×100 window: in a 1920×1040 working area at (0,0),
            ' it expects (860, 470).
            Assert.Equal(New Point(area.X + (area.Width - 200) \ 2, area.Y + (area.Height - 100) \ 2), window.Location)
        End Using
    End Sub

End Class
