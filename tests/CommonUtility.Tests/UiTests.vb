Imports System.Threading
Imports CommonUtility

Public Class UiTests

    <Fact>
    Public Sub MessageBoxShowsTextImageAndTitleUntilOkIsClicked()
        ' Filled in by the timer handler while the box is open and checked after it has closed.
        Dim text As String = Nothing, title As String = Nothing, shown As Image = Nothing, gap As Integer
        Dim img As New Bitmap(64, 64)
        Dim started As Date = Date.Now
        ' ShowWindow does not return until the box is closed, so a Forms timer on this same
        ' thread, which ticks inside that message loop, inspects the box and clicks OK.
        Using timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim box As Form = Application.OpenForms.OfType(Of XFormMsgBox)().FirstOrDefault()
                                       ' The box may not be up yet, so the handler keeps polling;
                                       ' after 20 seconds a box that exists but is hidden is
                                       ' closed so that ShowWindow returns.
                                       If box Is Nothing OrElse Not box.Visible Then
                                           If Date.Now - started > TimeSpan.FromSeconds(20) AndAlso box IsNot Nothing Then box.Close()
                                           Return
                                       End If
                                       ' The timer is stopped first so that no further tick runs
                                       ' while this one handles the box.
                                       timer.Stop()
                                       Dim label As Control = box.Controls.Find("lblContent", True)(0)
                                       Dim picture = CType(box.Controls.Find("picImage", True)(0), PictureBox)
                                       text = label.Text
                                       title = box.Text
                                       shown = picture.Image
                                       ' The label is expected to start 30 pixels to the right of
                                       ' the picture's right edge.
                                       gap = label.Left - picture.Right
                                       CType(box.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                   End Sub
            timer.Start()
            XFormMsgBox.ShowWindow("Saved to disk", img, "Done")
        End Using
        Assert.Equal("Saved to disk", text)
        Assert.Equal("Done", title)
        ' The very image object passed in is shown, not a copy of it.
        Assert.Same(img, shown)
        Assert.Equal(30, gap)
        Assert.Empty(Application.OpenForms.OfType(Of XFormMsgBox)())
    End Sub

    <Fact>
    Public Sub SafeInvokeRunsOnTheControlsThreadAndSwallowsFailures()
        Dim ready As New ManualResetEventSlim()
        Dim form As Form = Nothing
        Dim uiThreadId As Integer
        ' The form lives on a separate thread with its own message loop, so every SafeInvoke call
        ' from the test thread has to marshal across.
        Dim ui As New Thread(Sub()
                                 form = New Form()
                                 AddHandler form.Shown, Sub() ready.Set()
                                 uiThreadId = Thread.CurrentThread.ManagedThreadId
                                 Application.Run(form)
                             End Sub)
        ' A background thread cannot keep the test process alive if the loop never ends.
        ui.IsBackground = True
        ui.Start()
        ' By the time Shown fires the window handle exists, so Invoke calls can succeed.
        Assert.True(ready.Wait(20000))
        Try
            Assert.Equal(uiThreadId, form.SafeInvoke(Function() Thread.CurrentThread.ManagedThreadId))
            ' This overload passes the control itself into the function.
            Assert.Equal(uiThreadId, form.SafeInvoke(Function(f As Form) If(f Is form, Thread.CurrentThread.ManagedThreadId, -1)))
            Dim ran As Integer = 0
            form.SafeInvoke(Sub() ran = Thread.CurrentThread.ManagedThreadId)
            Assert.Equal(uiThreadId, ran)
            form.SafeInvoke(Sub(f As Form) f.Text = "named")
            Assert.Equal("named", form.SafeInvoke(Function(f As Form) f.Text))
            ran = 0
            form.SafeInvokeCallback(Sub() ran = Thread.CurrentThread.ManagedThreadId)
            Assert.Equal(uiThreadId, ran)
            Dim async As New ManualResetEventSlim()
            ' SafeBeginInvokeCallback returns without waiting, so the test waits on the event.
            form.SafeBeginInvokeCallback(Sub() async.Set())
            Assert.True(async.Wait(10000))

            ' A failing function or a Nothing control yields the default 0, while a Nothing action
            ' and a throwing callback are swallowed.
            Assert.Equal(0, form.SafeInvoke(Function() CInt("not a number")))
            Assert.Equal(0, CType(Nothing, Form).SafeInvoke(Function() 1))
            form.SafeInvoke(CType(Nothing, Action))
            form.SafeInvokeCallback(Sub() Throw New InvalidOperationException())
        Finally
            ' Close has to run on the UI thread; once the form closes, Application.Run returns and
            ' the thread can end.
            form.Invoke(New MethodInvoker(AddressOf form.Close))
            ui.Join(10000)
        End Try
    End Sub

    <Fact>
    Public Sub ClipboardAndScreenHelpersWorkOnTheDisplay()
        ClipboardHelper.SetString("copied text")
        Assert.Equal("copied text", ClipboardHelper.GetString())
        ' Setting an empty string leaves the previous clipboard text in place.
        ClipboardHelper.SetString("")
        Assert.Equal("copied text", ClipboardHelper.GetString())

        Dim primary As Rectangle = Screen.PrimaryScreen.Bounds
        ' Expects a single display; a union with Rectangle.Empty also stretches the bounds to take
        ' in the origin.
        Assert.Equal(Rectangle.Union(primary, Rectangle.Empty), ScreenHelper.GetAllScreenBounds())
        ' Converting to the all-screen space and back returns the original point, and the
        ' rectangle round trip likewise.
        Assert.Equal(New Point(5, 7), ScreenHelper.ClientToAllScreen(ScreenHelper.AllScreenToClient(New Point(5, 7))))
        Assert.Equal(New Rectangle(1, 2, 3, 4), ScreenHelper.AllScreenToClient(ScreenHelper.ClientToAllScreen(New Rectangle(1, 2, 3, 4))))
        ' A Nothing control gives the primary screen's bounds.
        Assert.Equal(primary, ScreenHelper.GetControlInsideScreenBounds(Nothing, False))
        Assert.Equal(Screen.PrimaryScreen.DeviceName, ScreenHelper.GetScreenByDeviceName(Screen.PrimaryScreen.DeviceName).DeviceName)
        ' An empty or unknown device name gives Nothing.
        Assert.Null(ScreenHelper.GetScreenByDeviceName(""))
        Assert.Null(ScreenHelper.GetScreenByDeviceName("no such screen"))
    End Sub

End Class
