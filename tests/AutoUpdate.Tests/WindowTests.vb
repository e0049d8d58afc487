Imports AutoUpdate
Imports UpdateServer

''' <summary>
''' Runs the two download windows, FrmUpdate and AutoUpdater, in this process on a thread of their
''' own against a FolderServer on 127.0.0.1; buttons and the closing question are driven with Xdo.
''' </summary>
Public Class WindowTests
    Implements IDisposable

    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "windows-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As FolderServer
    ''' <summary>
    ''' 200000 bytes of i Mod 251, a repeating 0 to 250 pattern (byte 251 is 0 again), so a download
    ''' that loses or reorders a chunk fails the byte comparison.
    ''' </summary>
    Private ReadOnly package As Byte() = Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 251)).ToArray()

    Public Sub New()
        Directory.CreateDirectory(root)
        File.WriteAllBytes(Path.Combine(root, "pkg.7z"), package)
        server = New FolderServer(root)
        ' UpdateInfo is shared static state, so each test starts from these values and sets the
        ' URL itself.
        UpdateInfo.Language = Nothing
        UpdateInfo.ProductName = "Sample"
        UpdateInfo.DownloadVersion = "2.0"
        UpdateInfo.DownloadedFile = Path.Combine(root, "downloaded.7z")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        Directory.Delete(root, True)
    End Sub

    ''' <summary>
    ''' Shows the window on an STA thread of its own, calls drive once it is shown, and returns
    ''' whether the window's thread ended within timeoutMs.
    ''' </summary>
    Private Shared Function RunWindow(Of T As Windows.Forms.Form)(form As T, drive As Action(Of T), Optional timeoutMs As Integer = 30000) As Boolean
        ' shown is set by the form's Shown event, or by the Finally if Application.Run ends early,
        ' so the wait can time out but never blocks on a form that failed to show.
        Dim shown As New Threading.ManualResetEvent(False)
        Dim thread As New Threading.Thread(Sub()
                                               AddHandler form.Shown, Sub() shown.Set()
                                               Try
                                                   ' Application.Run pumps messages on this thread
                                                   ' until the form closes; the thread ending is what
                                                   ' the Join reports.
                                                   Windows.Forms.Application.Run(form)
                                               Finally
                                                   shown.Set()
                                               End Try
                                           End Sub) With {.IsBackground = True}
        ' Windows Forms needs a single-threaded apartment, and the state must be set before Start.
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        ' drive runs on the test thread, so it may touch the form only through Invoke or by
        ' clicking through Xdo.
        Assert.True(shown.WaitOne(timeoutMs))
        drive(form)
        ' Returns False if the form was still open after timeoutMs, for example a download that
        ' never ends.
        Return thread.Join(timeoutMs)
    End Function

    ''' <summary>The text of the named control, read on the window's thread, once it is not "" (or "" after waitMs).</summary>
    Private Shared Function WaitText(form As Windows.Forms.Form, name As String, Optional waitMs As Integer = 20000) As String
        Dim watch = Stopwatch.StartNew()
        Dim text = ""
        While text = "" AndAlso watch.ElapsedMilliseconds < waitMs
            Threading.Thread.Sleep(200)
            ' Invoke reads the control on the window's thread; Find searches child controls
            ' recursively and takes the first match, throwing when the name is absent.
            text = CStr(form.Invoke(Function() form.Controls.Find(name, True)(0).Text))
        End While
        Return text
    End Function

    ''' <summary>A URL on a 127.0.0.1 port that nothing listens on.</summary>
    Friend Shared Function UnreachableUrl() As String
        Dim closed As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        closed.Start()
        ' Binding port 0 lets the OS pick a free port; stopping the listener at once leaves a port
        ' where connections are refused.
        Dim port = CType(closed.LocalEndpoint, Net.IPEndPoint).Port
        closed.Stop()
        Return String.Format("http://127.0.0.1:{0}/pkg.7z", port)
    End Function

    ''' <summary>Presses Cancel and answers the closing question.</summary>
    Private Shared Sub CancelAndAnswer(answer As String)
        ' Neither click passes sameClientAs, so both search every visible window of the display.
        Assert.True(Xdo.ClickWhenShown("取消"))
        Assert.True(Xdo.ClickWhenShown(answer))
    End Sub

    <Fact>
    Public Sub FrmUpdateDownloadsWithProgressThenCloses()
        UpdateInfo.DownloadURL = server.BaseUrl & "pkg.7z"
        ' FrmUpdate is expected to save under the system temp folder, named by the 32-character
        ' MD5 of the URL plus the version, with no extension; the Finally deletes it.
        Dim target = Path.Combine(Path.GetTempPath(), Utils.MD5(UpdateInfo.DownloadURL & "2.0", 32))
        Dim form As New FrmUpdate()
        Dim states As New List(Of String)
        ' Every text the state label takes is recorded, because later texts overwrite the "Update
        ' Pack = " text before the form closes.
        AddHandler form.Controls.Find("lbState", True)(0).TextChanged, Sub(s, e) states.Add(CType(s, Windows.Forms.Control).Text)
        Dim progress = CType(form.Controls.Find("pbDownFile", True)(0), Windows.Forms.ProgressBar)
        ' The program's own file stands beside the caller, as it does beside a program that
        ' references it, and so does a program of the caller's named Updater.exe.
        Dim beside = Path.Combine(Windows.Forms.Application.StartupPath, "AutoUpdate.exe")
        Dim callers = Path.Combine(Windows.Forms.Application.StartupPath, "Updater.exe")
        ' Overwrite True replaces a copy left by an earlier run.
        File.Copy(GetType(FrmUpdate).Assembly.Location, beside, True)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleApp.exe"), callers, True)
        Try
            Assert.True(RunWindow(form, Sub(f)
                                            Assert.Equal("Update new ...2.0", WaitText(f, "lbState"))
                                            Assert.True(Xdo.ClickWhenShown("Update"))
                                        End Sub))
            Assert.Equal(package, File.ReadAllBytes(target))
            Assert.Contains(states, Function(s) s.StartsWith("Update Pack = "))
            ' progress is read after the window's thread has ended; a complete download leaves the
            ' bar at 100.
            Assert.Equal(100, progress.Value)
        Finally
            File.Delete(target)
            File.Delete(beside)
            File.Delete(callers)
        End Try
    End Sub

    <Fact>
    Public Sub FrmUpdateWithoutURLLeavesUpdateDisabled()
        ' With an empty URL the Update button stays disabled, so the window can only be closed
        ' with Cancel.
        UpdateInfo.DownloadURL = ""
        Dim form As New FrmUpdate()
        Assert.True(RunWindow(form, Sub(f)
                                        Assert.False(CBool(f.Invoke(Function() f.Controls.Find("btnUpdate", True)(0).Enabled)))
                                        Assert.True(Xdo.ClickWhenShown("Cancel"))
                                    End Sub))
    End Sub

    <Fact>
    Public Sub AutoUpdaterDownloadsThenClosesItself()
        UpdateInfo.DownloadURL = server.BaseUrl & "pkg.7z"
        Dim form As New AutoUpdater()
        ' The label is taken before the run so its text can still be read after the form has
        ' closed; no button is pressed, because AutoUpdater downloads on its own and closes with
        ' OK.
        Dim status = form.Controls.Find("lblDownloadStatus", True)(0)
        Assert.True(RunWindow(form, Sub(f) Assert.Equal("软件更新 - Sample", CStr(f.Invoke(Function() f.Text)))))
        Assert.Equal(Windows.Forms.DialogResult.OK, form.DialogResult)
        Assert.Equal(package, File.ReadAllBytes(UpdateInfo.DownloadedFile))
        Assert.EndsWith(",100%", status.Text)
    End Sub

    <Fact>
    Public Sub AutoUpdaterCancelAsksAndYesEndsTheDownload()
        ' A listener that never answers keeps the download waiting.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        silent.Start()
        Try
            UpdateInfo.DownloadURL = String.Format("http://127.0.0.1:{0}/pkg.7z", CType(silent.LocalEndpoint, Net.IPEndPoint).Port)
            Dim form As New AutoUpdater()
            ' The 10 s limit checks that Yes ends the window promptly, even though the request
            ' never completes.
            Assert.True(RunWindow(form, Sub(f)
                                            CancelAndAnswer("No")
                                            ' The pause lets the No answer take effect before the
                                            ' check that the window is still visible.
                                            Threading.Thread.Sleep(1000)
                                            Assert.True(CBool(f.Invoke(Function() f.Visible)))
                                            CancelAndAnswer("Yes")
                                        End Sub, 10000))
        Finally
            silent.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AutoUpdaterShowsErrorsAndStaysOpen()
        ' Each URL with a part of the message it must show.
        Dim cases As New Dictionary(Of String, String) From {{"", "URI"}, {UnreachableUrl(), ""}, {server.BaseUrl & "missing.7z", "404"}}
        ' An empty URL must mention URI, an unreachable port may show any non-empty text (since ""
        ' is contained in every string), and a missing file must show 404; in each case the window
        ' stays open until Cancel and Yes.
        For Each c In cases
            UpdateInfo.DownloadURL = c.Key
            Assert.True(RunWindow(New AutoUpdater(), Sub(f)
                                                         Dim status = WaitText(f, "lblDownloadStatus")
                                                         Assert.NotEqual("", status)
                                                         Assert.Contains(c.Value, status)
                                                         Assert.True(CBool(f.Invoke(Function() f.Visible)))
                                                         CancelAndAnswer("Yes")
                                                     End Sub))
        Next
    End Sub

End Class
