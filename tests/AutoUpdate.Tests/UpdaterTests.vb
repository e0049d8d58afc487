Imports AutoUpdate
Imports UpdateServer

''' <summary>
''' Runs AutoUpdate.exe as its own process, as a user does, against a FolderServer on 127.0.0.1, with
''' a sample application and a copy of 7z in a folder of the test's own. TMPDIR points the
''' updater's temp folder there too.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets a fresh root under the system temp folder, named with a dashless GUID, so
    ''' runs do not share the served, app, temp or 7z paths; Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "updater-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly served As String = Path.Combine(root, "served")
    Private ReadOnly app As String = Path.Combine(root, "app")
    Private ReadOnly temp As String = Path.Combine(root, "temp")
    ''' <summary>
    ''' zip7 is a file path, not a folder: the constructor copies the 7z binary to it, UpdateArgs
    ''' hands it to the updater, and the first test expects it to be gone afterwards.
    ''' </summary>
    Private ReadOnly zip7 As String = Path.Combine(root, "7z")
    Private ReadOnly server As FolderServer
    ''' <summary>
    ''' updater holds the process StartUpdater launched last, so Dispose can kill it if a failed
    ''' assertion left it running; updaterWindow keeps the window id PressUpdate found, so later
    ''' clicks go only to buttons of that same X client.
    ''' </summary>
    Private updater As Process
    Private updaterWindow As String

    Public Sub New()
        ' The zip7 path is not created here because File.Copy writes a file at that path; the
        ' source folder is made later by MakePackage.
        For Each folder In {served, app, temp}
            Directory.CreateDirectory(folder)
        Next
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleApp.exe"), Path.Combine(app, "SampleApp.exe"))
        ' Copies from /usr/bin/7z, so these tests need 7z installed there.
        File.Copy("/usr/bin/7z", zip7)
        server = New FolderServer(served)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The updater is killed before the server is disposed, so it cannot keep downloading; root
        ' is deleted last and recursively, which removes the app, temp and 7z copies with it.
        If updater IsNot Nothing AndAlso Not updater.HasExited Then updater.Kill()
        server.Dispose()
        ' DownloadInfo.html is written beside the test binaries, outside root, so it needs a
        ' delete of its own.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DownloadInfo.html"))
        Directory.Delete(root, True)
    End Sub

    ''' <summary>Packs the given name/text pairs into served/name with 7z and returns its bytes.</summary>
    Private Function MakePackage(name As String, ParamArray files As String()) As Byte()
        Dim source = Path.Combine(root, "source")
        Directory.CreateDirectory(source)
        ' files alternates name and text, so (newfile.txt, v2) writes one file named newfile.txt
        ' that contains v2; with an odd count, files(i + 1) goes out of range.
        For i = 0 To files.Length - 1 Step 2
            File.WriteAllText(Path.Combine(source, files(i)), files(i + 1))
        Next
        ' 7z's a command adds everything in source (the dot, with source as the working directory)
        ' to the archive in served, and -bd turns off its progress indicator; stdout is drained
        ' before WaitForExit so a full pipe cannot stall 7z.
        Using p = Process.Start(New ProcessStartInfo("7z", String.Format("a -bd ""{0}"" .", Path.Combine(served, name))) With {.WorkingDirectory = source, .UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        ' Returning the archive's bytes lets a test split or rewrite the package, as the resume
        ' test does.
        Return File.ReadAllBytes(Path.Combine(served, name))
    End Function

    ''' <summary>Starts AutoUpdate.exe with key=value arguments; Nothing starts it with none.</summary>
    Private Sub StartUpdater(args As Dictionary(Of Integer, String))
        ' Each entry becomes one quoted argument such as "[string 3780]=2.0", the form ProcessCMD
        ' parses; with Nothing, the command line holds only the exe path.
        Dim line = If(args Is Nothing, "", String.Join(" ", args.Select(Function(kv) String.Format("""[string {0}]={1}""", kv.Key, kv.Value))))
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AutoUpdate.exe") & """ " & line) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' TMPDIR moves the updater's temp folder into the test's own temp folder, so a test can
        ' plant a partial .tmp there and later check that no files are left.
        psi.EnvironmentVariables("TMPDIR") = temp
        updater = Process.Start(psi)
        ' Mono's messages from the updater are read and dropped, so they neither fill a pipe nor the test log.
        updater.BeginOutputReadLine()
        updater.BeginErrorReadLine()
    End Sub

    ''' <summary>
    ''' Per the ProcessCMD test, 3754 sets the download URL, 3780 the offered version and 3924 the
    ''' full-update flag (fullUpdate.ToString() gives True or False); the other keys carry the app's
    ''' path, the product name, the installed version 1.0 and the path of the 7z copy.
    ''' </summary>
    Private Function UpdateArgs(file As String, Optional fullUpdate As Boolean = False) As Dictionary(Of Integer, String)
        Return New Dictionary(Of Integer, String) From {
            {3754, server.BaseUrl & file}, {3780, "2.0"}, {3814, Path.Combine(app, "SampleApp.exe")},
            {3880, "Sample"}, {3906, "1.0"}, {3924, fullUpdate.ToString()}, {4006, zip7}}
    End Function

    ''' <summary>Waits until the window shows the new version, then presses Update.</summary>
    Private Sub PressUpdate()
        updaterWindow = Xdo.WaitWindow("发现新版本: 2.0")
        Assert.NotNull(updaterWindow)
        ' sameClientAs limits the search to windows of the updater's own X client, so a button
        ' with the same caption in another program is not pressed.
        Assert.True(Xdo.ClickWhenShown("更新", sameClientAs:=updaterWindow))
    End Sub

    ''' <summary>Presses OK on the updater's error box.</summary>
    Private Sub AnswerErrorBox()
        Dim box = Xdo.WaitWindow("软件版本更新")
        Assert.NotNull(box)
        Assert.True(Xdo.ClickWhenShown("OK", sameClientAs:=box))
    End Sub

    ''' <summary>What the application wrote when started (it starts as the updater ends), or "" after waitMs.</summary>
    Private Function Started(folder As String, Optional waitMs As Integer = 15000) As String
        Dim file = Path.Combine(folder, "started.txt")
        Dim watch = Stopwatch.StartNew()
        ' Polls every 200 ms until the app writes started.txt or waitMs runs out, so with the
        ' default 15000, a run in which the app never starts costs about 15 s.
        While Not IO.File.Exists(file) AndAlso watch.ElapsedMilliseconds < waitMs
            Threading.Thread.Sleep(200)
        End While
        ' The extra pause gives the writer time to finish before the file is read.
        Threading.Thread.Sleep(200)
        ' An absent file gives "", which the missing-package test expects after waiting only 2000
        ' ms.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    <Fact>
    Public Sub UpdatesTheApplicationAndStartsItAgain()
        MakePackage("pkg.7z", "newfile.txt", "v2")
        ' A download info page stands beside the updater, with no picture there (Dispose removes it).
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DownloadInfo.html"), "<html><body>2.0</body></html>")
        StartUpdater(UpdateArgs("pkg.7z"))
        ' The window titled with the product name must show up before PressUpdate waits for the
        ' new-version caption.
        Assert.NotNull(Xdo.WaitWindow("软件更新 - Sample"))
        PressUpdate()

        ' WaitForExit(30000) returns False on timeout, so a stuck updater fails the test instead
        ' of hanging it.
        Assert.True(updater.WaitForExit(30000))
        Assert.Equal("v2", File.ReadAllText(Path.Combine(app, "newfile.txt")))
        Assert.Contains("newfile.txt", Started(app))
        ' After a successful update, the 7z copy handed to the updater must be gone and the temp
        ' folder must hold no files.
        Assert.False(File.Exists(zip7))
        Assert.Empty(Directory.GetFiles(temp))
    End Sub

    <Fact>
    Public Sub ResumesAPartialDownloadWithARangeRequest()
        Dim package = MakePackage("pkg.7z", "newfile.txt", "resumed")
        Dim half = package.Length \ 2
        ' This is the name the updater is expected to resume from: the 32-character MD5 of the URL
        ' followed by the version, plus .7z.tmp, inside TMPDIR. For a 1001-byte package, half is
        ' 500 by integer division, so the .tmp holds bytes 0 to 499.
        Dim tmp = Path.Combine(temp, Utils.MD5(server.BaseUrl & "pkg.7z" & "2.0", 32) & ".7z.tmp")
        File.WriteAllBytes(tmp, package.Take(half).ToArray())
        ' Only the resumed download is a good archive: the .tmp holds the true first half, the
        ' server's first half is zeros.
        Array.Clear(package, 0, half)
        ' The served file keeps its full length, so the size the server reports still matches the
        ' whole archive.
        File.WriteAllBytes(Path.Combine(served, "pkg.7z"), package)

        StartUpdater(UpdateArgs("pkg.7z"))
        PressUpdate()

        Assert.True(updater.WaitForExit(30000))
        Assert.Equal("resumed", File.ReadAllText(Path.Combine(app, "newfile.txt")))
        ' A finished resume must use up the .tmp.
        Assert.False(File.Exists(tmp))
    End Sub

    <Fact>
    Public Sub RetriesAfterTheFirstConnectionIsDroppedAndStartsOverWhenRangeIsIgnored()
        Dim package = MakePackage("pkg.7z", "newfile.txt", "retried")
        ' A server of the test's own: once dropNext is set it resets the next connection; it answers each other request.
        Dim front As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        front.Start()
        ' dropNext and dropped are shared with the serving thread through the closure: the test
        ' sets dropNext, and the thread clears it and counts the drop.
        Dim dropNext = False, dropped = 0
        Dim serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Using client = front.AcceptTcpClient()
                                                          Dim stream = client.GetStream()
                                                          Dim reader As New StreamReader(stream)
                                                          ' Only the request line decides whether a body
                                                          ' follows: any request that does not start with GET
                                                          ' gets headers alone. The header lines are then read
                                                          ' up to the blank line, and Range is ignored.
                                                          Dim isGet = reader.ReadLine().StartsWith("GET")
                                                          While reader.ReadLine() <> ""
                                                          End While
                                                          If dropNext Then
                                                              dropNext = False
                                                              dropped += 1
                                                              ' A linger time of zero makes the close at the end
                                                              ' of the Using a reset rather than a normal close,
                                                              ' so the updater sees an aborted connection.
                                                              client.LingerState = New Net.Sockets.LingerOption(True, 0)
                                                              Continue Do
                                                          End If
                                                          ' Every answer is the whole package with status 200
                                                          ' and Connection: close, so each request arrives on
                                                          ' a new connection.
                                                          Dim head = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & package.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                                          stream.Write(head, 0, head.Length)
                                                          If isGet Then stream.Write(package, 0, package.Length)
                                                      End Using
                                                  Loop
                                              Catch
                                              End Try
                                          End Sub) With {.IsBackground = True}
        serve.Start()
        Try
            Dim args = UpdateArgs("pkg.7z")
            ' Points the download at the test's own listener on the port the OS chose, in place of
            ' the FolderServer URL.
            args(3754) = String.Format("http://127.0.0.1:{0}/pkg.7z", CType(front.LocalEndpoint, Net.IPEndPoint).Port)
            ' An earlier try left the first half in the .tmp; the server sends the whole file all the same.
            File.WriteAllBytes(Path.Combine(temp, Utils.MD5(args(3754) & "2.0", 32) & ".7z.tmp"), package.Take(package.Length \ 2).ToArray())
            StartUpdater(args)
            ' The window has read the file's size by now: the next connection is the download's.
            Assert.NotNull(Xdo.WaitWindow("发现新版本: 2.0"))
            ' Setting the flag only once the window is up lets the earlier request be answered
            ' normally, so the download's first connection is the one that gets reset.
            dropNext = True
            PressUpdate()

            Assert.True(updater.WaitForExit(30000))
            Assert.Equal("retried", File.ReadAllText(Path.Combine(app, "newfile.txt")))
            ' One drop shows that a retry happened; newfile.txt holding "retried" shows the stale
            ' half in the .tmp was not kept when the answer was a full 200.
            Assert.Equal(1, dropped)
        Finally
            ' Stopping the listener makes the pending AcceptTcpClient throw, and the empty Catch
            ' ends the background thread.
            front.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AMissingPackageEndsInTheErrorBox()
        ' missing.7z was never packed, so the FolderServer has no such file; after OK, the app
        ' must not start within 2 s and the temp folder must hold no files.
        StartUpdater(UpdateArgs("missing.7z"))
        PressUpdate()

        AnswerErrorBox()
        Assert.True(updater.WaitForExit(30000))
        Assert.Equal("", Started(app, 2000))
        Assert.Empty(Directory.GetFiles(temp))
    End Sub

    <Fact>
    Public Sub AFullUpdateRunsTheInstallerSilentlyThenTheApplication()
        ' A copy of the sample app serves as setup.exe, so running it leaves a started.txt that
        ' Started(temp) can read.
        File.Copy(Path.Combine(app, "SampleApp.exe"), Path.Combine(served, "setup.exe"))
        Dim args = UpdateArgs("setup.exe", fullUpdate:=True)
        ' Key 3948 gets S, and the installer's record must then end with /S.
        args(3948) = "S"
        StartUpdater(args)
        PressUpdate()

        Assert.True(updater.WaitForExit(30000))
        Assert.EndsWith("/S", Started(temp).TrimEnd())
        Assert.NotEqual("", Started(app))
        ' No .exe may remain in the temp folder once the install has run.
        Assert.False(Directory.GetFiles(temp).Any(Function(f) f.EndsWith(".exe")))
    End Sub

    <Fact>
    Public Sub ClosingAsksFirstAndNoKeepsTheWindow()
        MakePackage("pkg.7z", "newfile.txt", "v2")
        StartUpdater(UpdateArgs("pkg.7z"))
        updaterWindow = Xdo.WaitWindow("发现新版本: 2.0")

        Assert.True(Xdo.ClickWhenShown("取消", sameClientAs:=updaterWindow))
        Assert.True(Xdo.ClickWhenShown("No", sameClientAs:=updaterWindow))
        ' False here means the updater was still running 2 s after the No answer, and the
        ' product-named window of the same client must still be there.
        Assert.False(updater.WaitForExit(2000))
        Assert.NotNull(Xdo.WaitWindow("软件更新 - Sample", 1000, updaterWindow))

        Assert.True(Xdo.ClickWhenShown("取消", sameClientAs:=updaterWindow))
        Assert.True(Xdo.ClickWhenShown("Yes", sameClientAs:=updaterWindow))
        Assert.True(updater.WaitForExit(30000))
        ' The second Cancel, answered Yes, ends the updater without applying the package.
        Assert.False(File.Exists(Path.Combine(app, "newfile.txt")))
    End Sub

    <Fact>
    Public Sub NoArgumentsOrABadFlagShowTheErrorBoxAndEnd()
        ' Two bad inputs: no arguments at all, and a full-update flag of maybe, which does not
        ' parse as a Boolean; each must end in the error box and a process exit.
        For Each args In {Nothing, New Dictionary(Of Integer, String) From {{3754, server.BaseUrl & "pkg.7z"}, {3924, "maybe"}}}
            StartUpdater(args)
            AnswerErrorBox()
            Assert.True(updater.WaitForExit(30000))
        Next
    End Sub

    <Fact>
    Public Sub ProcessCMDAppliesKeysAndSkipsTokensWithTwoEquals()
        ' With no arguments at all, ProcessCMD returns False.
        Assert.False(Utils.ProcessCMD(New String() {}))
        UpdateInfo.ProductName = "before"
        ' The first element stands for the program name. The spaced token shows that keys and
        ' values are trimmed, TRUE shows case-insensitive Boolean parsing, and the token with two
        ' equals signs is skipped, so ProductName keeps the value set just before.
        Assert.True(Utils.ProcessCMD({"AutoUpdate.exe", "[string 3754]=http://127.0.0.1/p.7z", " [string 3780] = 2.0 ", "[string 3924]=TRUE", "[string 3880]=a=b"}))
        Assert.Equal("http://127.0.0.1/p.7z", UpdateInfo.DownloadURL)
        Assert.Equal("2.0", UpdateInfo.DownloadVersion)
        Assert.True(UpdateInfo.FullUpdate)
        Assert.Equal("before", UpdateInfo.ProductName)

        ' A flag that is not a Boolean is not swallowed: ProcessCMD throws FormatException.
        Assert.Throws(Of FormatException)(Function() Utils.ProcessCMD({"[string 3924]=yes"}))
    End Sub

End Class
