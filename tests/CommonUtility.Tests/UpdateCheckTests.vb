Imports CommonUtility.ProjectInfoManger
Imports UpdateServer

''' <summary>
''' Runs AutoUpdate.CheckUpdateNew against the update XML served from 127.0.0.1. The check looks for
''' the updater beside the running program, here the test runner, so the found case copies
''' AutoUpdate.exe there under the name the check starts, and removes it and kills the process after.
''' </summary>
Public Class UpdateCheckTests
    Implements IDisposable

    Private ReadOnly served As String = Path.Combine(Path.GetTempPath(), "update-check-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As FolderServer
    Private ReadOnly updaterPath As String = Path.Combine(Application.StartupPath, "IOOBDBUSCOM.exe")

    Public Sub New()
        File.Delete(updaterPath)
        Directory.CreateDirectory(served)
        server = New FolderServer(served)
        AppInfo.Init(Companys.enumDomainsID.ixvitro, Products.AppNameEnum.VideoConverterUltimate, "en")
        Urls.Update = server.BaseUrl & "vcu.xml"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim updater = FindProcess(updaterPath)
        If updater IsNot Nothing Then updater.Kill()
        File.Delete(updaterPath)
        AutoUpdate.isAutoUpdate = True
        server.Dispose()
        Directory.Delete(served, True)
    End Sub

    Private Sub Serve(version As String, Optional fullUpdate As String = "<fullupdate>True</fullupdate>")
        File.WriteAllText(Path.Combine(served, "vcu.xml"), String.Format(
            "<Ixvitro.example><version>{0}</version><diskurl>{1}package.7z</diskurl><date>2026-12-01</date>" &
            "{2}<installtype>patch</installtype></Ixvitro.example>", version, server.BaseUrl, fullUpdate))
    End Sub

    ''' <summary>The running process whose command line holds text, read from /proc.</summary>
    Private Shared Function FindProcess(text As String) As Process
        For Each p In Process.GetProcesses()
            Try
                If File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(text) Then Return p
            Catch
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pumps messages for the check's timer until found gives a value or seconds pass; any
    ''' message box the check shows is closed, its texts kept in shown.
    ''' </summary>
    Private Shared Function Pump(Of T As Class)(found As Func(Of T), seconds As Integer, shown As List(Of String)) As T
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box In Application.OpenForms.OfType(Of XFormMsgBox)().ToList()
                                        shown.AddRange(box.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Try
            Do
                Application.DoEvents()
                Dim result = found()
                If result IsNot Nothing OrElse DateTime.Now > deadline Then Return result
                Threading.Thread.Sleep(20)
            Loop
        Finally
            closer.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub CheckUpdateNewStartsTheUpdaterWhenTheServerHasANewerVersion()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AutoUpdate.exe"), updaterPath, True)
        Serve("5.3.0")

        AutoUpdate.CheckUpdateNew()
        Dim updater = Pump(Function() FindProcess(updaterPath), 10, New List(Of String))

        Assert.NotNull(updater)
        Assert.Contains("productId:" & server.BaseUrl & "package.7z;version:5.3.0;", File.ReadAllText("/proc/" & updater.Id & "/cmdline"))
        Assert.Equal("2026-12-01", AutoUpdate.UpInfo.LastUpdateTime)
    End Sub

    ''' <summary>Runs the check and returns the texts of the message boxes it showed.</summary>
    Private Shared Function CheckAndCollect() As List(Of String)
        Dim shown As New List(Of String)
        AutoUpdate.CheckUpdateNew()
        Pump(Function() If(shown.Count > 0, shown, Nothing), 10, shown)
        Return shown
    End Function

    <Fact>
    Public Sub CheckUpdateNewReportsNoUpdateForTheSameVersion()
        Serve("5.2.3")
        AutoUpdate.isAutoUpdate = False

        Assert.Contains("暂无更新", CheckAndCollect())
    End Sub

    <Fact>
    Public Sub ANewerVersionWithFewerDigitsAndNoFullUpdateNodeIsFoundWhole()
        ' 6.0 is newer than the local 5.2.3, though "60" is less than "523".
        Serve("6.0", "")

        Assert.Contains("未找到更新程序", CheckAndCollect())
        Assert.Equal("patch", AutoUpdate.UpInfo.InstallType)
        Assert.False(AutoUpdate.UpInfo.FullUpdate)
    End Sub

    <Fact>
    Public Sub AServerErrorAfterAFoundUpdateReportsNoUpdate()
        Serve("5.3.0")
        Assert.Contains("未找到更新程序", CheckAndCollect())

        File.Delete(Path.Combine(served, "vcu.xml"))
        AutoUpdate.isAutoUpdate = False

        Assert.Equal("暂无更新", CheckAndCollect().Intersect({"暂无更新", "未找到更新程序"}).Single())
    End Sub

End Class
