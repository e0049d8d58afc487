Imports System.ComponentModel
Imports System.IO
Imports System.Net

Partial Public Class FrmUpdatePlus
    Inherits Form

    Private dWebClient As WebClient = Nothing
    ''' <summary>
    ''' Request, response and temp-file stream for the current download attempt. Each pass of the
    ''' retry loop in DownloadFileIgnoreInfo replaces them. mStream is closed after the body is
    ''' copied and again in the error handler.
    ''' </summary>
    Private dReq As HttpWebRequest = Nothing
    Private resp As HttpWebResponse = Nothing
    Private mStream As Stream = Nothing
    ''' <summary>
    ''' Bytes already in the .tmp file when an attempt starts. It becomes the Range offset and is
    ''' reset to 0 when the server ignores the range.
    ''' </summary>
    Private fileSize As Long = 0
    ''' <summary>
    ''' Expected full file size: the response ContentLength plus the bytes already held. It is
    ''' compared with the finished .tmp length to decide success, and it is the denominator of the
    ''' progress percentage.
    ''' </summary>
    Private remoteFileSize As Long = 0
    ''' <summary>
    ''' Running byte count. It is written on the worker thread and read by the progress lambda on
    ''' the UI thread and by the closing log line.
    ''' </summary>
    Private receiveSize As Long = 0
    ''' <summary>
    ''' Limits progress refreshes to about one per second, so the UI thread is not invoked for every
    ''' 16 KB chunk.
    ''' </summary>
    Private watch As Stopwatch = Nothing

    Public Sub New()
        ' 此调用是窗体设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
    End Sub

    ''' <summary>
    ''' Parameterless delegate used only to wrap lambdas passed to Invoke, so their bodies run on
    ''' the UI thread.
    ''' </summary>
    Public Delegate Sub UpdateDelegate()

    ''' <summary>
    ''' Shared failure exit for every error path. It shows the reason, opens DownloadURL through the
    ''' shell so the user can fetch the file by hand, and then ends the process with End. No caller
    ''' ever resumes after it.
    ''' </summary>
    Private Sub UpdateState(ByVal msg As String)
        ' Invoke blocks the calling worker thread until the message box is dismissed, because the
        ' whole body runs on the UI thread.
        Invoke(New UpdateDelegate(Sub()
                                      Dim info As String = "更新失败"
                                      If Not String.IsNullOrEmpty(msg) Then
                                          info = info & ": " & msg
                                      End If
                                      MsgBox(info, MsgBoxStyle.Critical, "软件版本更新")
                                      Try
                                          ' Errors from launching the URL are swallowed, so the
                                          ' process still ends below.
                                          Process.Start(UpdateInfo.DownloadURL)
                                          Application.DoEvents()
                                      Catch ex As Exception
                                      End Try
                                      End
                                  End Sub))
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
        ' Disabled before the worker starts, so a second click cannot start a parallel download
        ' into the same temp file.
        btnUpdate.Enabled = False

        ' The download runs on a BackgroundWorker so the form stays responsive; progress comes
        ' back to the UI through Invoke.
        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, AddressOf DownloadFileIgnoreInfo

        worker.RunWorkerAsync()
        Me.TopMost = False
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Closing goes through FormUpdate_FormClosing, which always asks for confirmation.
        Me.Close()
    End Sub

    Private Sub EnterFtpAndDir()
    End Sub

    Private Sub 制作备份还原文件()
    End Sub

#Region "Form Load"

    Private Sub FrmUpdatePlus_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Turns off the cross-thread check, so background code that touches controls directly does
        ' not throw.
        Form.CheckForIllegalCrossThreadCalls = False
        Me.Font = System.Drawing.SystemFonts.DefaultFont
        lbState.Text = ""
        lbState.Font = New Font(SystemFonts.CaptionFont.FontFamily, SystemFonts.CaptionFont.Size, FontStyle.Bold)

        ' The banner source is picked in order: Final.jpg, then State.jpg, then DownloadInfo.html
        ' in the browser control. Only the first file that exists is used.
        Dim pic As String = Application.StartupPath & "\Final.jpg"
        Dim picState As String = Application.StartupPath & "\State.jpg"
        Dim picInfo As String = Application.StartupPath & "\DownloadInfo.html"
        Dim bShowPic As Boolean = IO.File.Exists(pic)

        If bShowPic Then
            imgUpdate.Image = Image.FromFile(pic)
        Else
            Dim bShowPicState As Boolean = IO.File.Exists(picState)
            If bShowPicState Then
                imgUpdate.Image = Image.FromFile(picState)
            Else
                Dim bShowPicInfo As Boolean = IO.File.Exists(picInfo)
                If bShowPicInfo Then
                    webBrowser1.Navigate(picInfo)
                End If
            End If
        End If

        webBrowser1.ScriptErrorsSuppressed = False

        Try
            ' GetCommandLineArgs puts the executable path at index 0, so a length under 2 means no
            ' arguments were passed. UpdateState then ends the process, and the End below it is
            ' not reached.
            Dim arr As String() = System.Environment.GetCommandLineArgs

            If arr.Length < 2 Then

                UpdateState("没有可更新的文件")

                End

            Else

                Try
                    ' Arguments are handed to Utils.ProcessCMD. If it throws, the message is shown
                    ' through UpdateState and the process exits before the form is shown.
                    Utils.ProcessCMD(arr)

                    ' Centers the form in the primary working area. For example, a 1920-pixel-wide
                    ' area and a 600-pixel form give x = 660.
                    Dim x As Integer = Math.Round((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
                    Me.Location = New Point(x, Math.Round((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2))
                Catch ex As Exception
                    Logger.Instance.[Error](ex)
                    UpdateState(ex.Message)
                End Try

            End If

        Catch ex As Exception
            Logger.Instance.[Error](ex)
            UpdateState(ex.Message)
        End Try
    End Sub

    Private Sub FrmUpdatePlus_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = "软件更新 - " & UpdateInfo.ProductName
        ' The size is fetched synchronously on the UI thread before the HTML summary is built, so
        ' the form waits on that request while it is shown.
        UpdateInfo.DownloadedFileSize = Utils.GetFileSize(UpdateInfo.DownloadURL)
        Dim sizeText As String = Utils.FormatSizeFromByte(UpdateInfo.DownloadedFileSize, 2)
        Dim htmlHead As String = "<html><body>"
        Dim htmlFoot As String = "</body></html>"
        Dim title As String = "更新" & Space(1) & UpdateInfo.ProductName
        Dim html As String = "<h3>" & title & "</h3>"
        html = html & "<p>版本: " & UpdateInfo.DownloadVersion & "</p>"
        html = html & "<br/>"
        html = html & "<p>文件大小: " & sizeText & "</p>"
        html = html & "<br/>"
        html = html & "<p>更新时间: " & UpdateInfo.LastUpdateTime & "</p>"

        Dim bHasUrl As Boolean = Not String.IsNullOrEmpty(UpdateInfo.DownloadURL)
        ' The Update button is only enabled when a download URL exists; otherwise the form shows
        ' no action besides closing.
        If bHasUrl Then
            pbDownFile.Style = ProgressBarStyle.Continuous
            lbState.Text = "发现新版本: " & UpdateInfo.DownloadVersion
            btnUpdate.Enabled = True
        End If

        Dim bShowInfo As Boolean = Not String.IsNullOrEmpty(UpdateInfo.DownloadURL)
        If bShowInfo Then
            webBrowser1.DocumentText = htmlHead & html & htmlFoot
            webBrowser1.Visible = True
        Else
            webBrowser1.Visible = False
        End If
    End Sub

#End Region

#Region "Form Closing"

    Private Sub FormUpdate_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
        Dim bCancel As Boolean
        ' Every close asks this question, including the Cancel button and closes before any
        ' download starts. Answering No keeps the form open.
        bCancel = MsgBox("正在下载更新文件（勿断电、断网）。强制退出将导致安装失败。
还要强行退出吗？",
                         vbQuestion + vbYesNo, "软件版本更新") = MsgBoxResult.No

        If bCancel Then
            e.Cancel = True
        Else
            ' Confirming the exit logs how far the download got, then 更新完成 deletes the partial and
            ' completed files and ends the process.
            Logger.Instance.Info(String.Format("Size:{0}/{1}", receiveSize, remoteFileSize))
            更新完成(Nothing, Nothing)
        End If
    End Sub

#End Region

    Private Sub DownloadFileIgnoreInfo(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim i As Integer
        ' A full update downloads an installer (.exe). Otherwise it downloads a 7z archive that
        ' ExtractFiles unpacks over the application folder.
        Dim bforceUpdate = UpdateInfo.FullUpdate

        If bforceUpdate Then
            ' The file name is the MD5 of URL plus version. The same release therefore always maps
            ' to the same temp path, which lets a later run resume the .tmp file left by an
            ' interrupted one.
            UpdateInfo.DownloadedFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.exe", Utils.MD5(UpdateInfo.DownloadURL & UpdateInfo.DownloadVersion, 32)))
        Else
            UpdateInfo.DownloadedFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.7z", Utils.MD5(UpdateInfo.DownloadURL & UpdateInfo.DownloadVersion, 32)))
        End If

        ' Data is written to the .tmp file and renamed to DownloadedFile only after its length
        ' matches the expected size.
        UpdateInfo.DownloadedTempFile = UpdateInfo.DownloadedFile & ".tmp"
        Logger.Instance.Info(String.Format("DownloadURL:{0}", UpdateInfo.DownloadURL))
        Logger.Instance.Info(String.Format("DownloadedFile:{0}", UpdateInfo.DownloadedFile))

        ' Raises the per-host connection limit for all HttpWebRequests in this process.
        ServicePointManager.DefaultConnectionLimit = 100

        ' Four attempts, i = 0 to 3. A verified download leaves through Exit Sub. A failure on the
        ' last attempt reaches UpdateState, which ends the process.
        For i = 0 To 3

            If i > 0 Then
                Logger.Instance.Info(String.Format("下载 第:{0}次下载", i))
            End If

            Try
                If Not String.IsNullOrEmpty(UpdateInfo.DownloadedTempFile) Then
                    If Not IO.File.Exists(UpdateInfo.DownloadedTempFile) Then
                        mStream = New IO.FileStream(UpdateInfo.DownloadedTempFile, FileMode.Create, FileAccess.Write)
                        fileSize = 0
                    Else
                        ' Existing partial data is kept. The stream opens at position 0, so
                        ' seeking fileSize from the current position puts the write pointer at the
                        ' end of the data already saved.
                        mStream = IO.File.Open(UpdateInfo.DownloadedTempFile, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                        fileSize = mStream.Length
                        '移动文件流指针
                        mStream.Seek(fileSize, SeekOrigin.Current)
                        Logger.Instance.Info(String.Format("Resume from:{0}", fileSize))
                    End If
                End If

                '请求文件头信息
                dReq = WebRequest.Create(UpdateInfo.DownloadURL)

                ' The 20-second timeout applies to GetResponse, not to the whole transfer.
                dReq.Timeout = 20000

                dReq.Headers.Add("Accept-Language", Utils.GetHttpAcceptLanguage)

                If fileSize > 0 Then

                    ' Asks only for the missing tail. With 4,194,304 bytes on disk, the Range
                    ' header requests bytes from offset 4,194,304 to the end.
                    dReq.AddRange(fileSize)

                End If

                Try

                    resp = dReq.GetResponse()

                    '服务器不支持断点续传时返回整个文件,从头写入
                    If resp.StatusCode <> HttpStatusCode.PartialContent Then
                        ' Any status other than 206 means the whole file is coming. The offset and
                        ' the temp file are both truncated so the body is not appended after stale
                        ' bytes.
                        fileSize = 0
                        mStream.SetLength(0)
                    End If

                    ' When ContentLength equals the bytes already held, the body is not read. The
                    ' size check below then uses whatever remoteFileSize held from an earlier
                    ' attempt.
                    If resp.ContentLength <> fileSize Then

                        remoteFileSize = resp.ContentLength + fileSize

                        watch = New Stopwatch()
                        watch.Start()
                        'GetResponseStream() 方法获取来自 Internet 资源的数据流。
                        Dim stream As Stream = resp.GetResponseStream()

                        receiveSize = fileSize

                        ' VB array bounds are inclusive, so this buffer holds 16,385 bytes.
                        Dim buffer(1024 * 16) As Byte

                        Dim readCount As Long = stream.Read(buffer, 0, buffer.Length)

                        Dim bIsShowProcess As Boolean

                        While readCount > 0

                            ' The count is added before the write. If the write fails, receiveSize
                            ' can run ahead of the file, but success is judged by the file length,
                            ' not by this counter.
                            receiveSize = receiveSize + readCount

                            Try

                                mStream.Write(buffer, 0, readCount)

                                readCount = stream.Read(buffer, 0, buffer.Length)

                                ' The next chunk is read before the progress check, so the refresh
                                ' interval is measured across whole read-and-write cycles.
                                bIsShowProcess = watch.ElapsedMilliseconds >= 1000 '1秒刷新一次

                                If bIsShowProcess Then
                                    Me.Invoke(New UpdateDelegate(Sub()
                                                                     Dim bMarquee As Boolean = pbDownFile.Style = ProgressBarStyle.Marquee
                                                                     If bMarquee Then
                                                                         pbDownFile.Style = ProgressBarStyle.Blocks
                                                                     End If

                                                                     ' Example: 5,242,880 of 10,485,760 bytes gives
                                                                     ' 50.00, and the bar is set to 50.
                                                                     Dim percent As Double = Math.Round(receiveSize / remoteFileSize * 100, 2)

                                                                     pbDownFile.Value = CInt(Math.Round(percent))

                                                                     lbState.Text = String.Format("下载文件中,{0}/{1},{2}%",
                                                                                                  Utils.FormatSizeFromByte(Me.receiveSize, 2),
                                                                                                  Utils.FormatSizeFromByte(Me.remoteFileSize, 2),
                                                                                                  percent)

                                                                     ' Restarting the stopwatch after each refresh is
                                                                     ' what keeps refreshes about one second apart.
                                                                     watch.Reset()
                                                                     watch.Start()
                                                                 End Sub))
                                End If

                            Catch ex As Exception
                                ' A failed write or read ends the copy loop. Whether the attempt
                                ' succeeded is then decided only by the length comparison below.
                                Exit While
                            End Try
                        End While

                        If stream IsNot Nothing Then stream.Close()
                        If mStream IsNot Nothing Then mStream.Close()

                    End If

                    If IO.File.Exists(UpdateInfo.DownloadedTempFile) Then

                        Dim fileinfo As IO.FileInfo = New IO.FileInfo(UpdateInfo.DownloadedTempFile)

                        ' Success requires the .tmp length to equal exactly the expected total. A
                        ' short file falls to the else branch, and the next attempt resumes from
                        ' its current length.
                        If fileinfo.Length = remoteFileSize Then

                            Try
                                If IO.File.Exists(UpdateInfo.DownloadedFile) Then
                                    Try
                                        IO.File.Delete(UpdateInfo.DownloadedFile)
                                    Catch ex As Exception
                                        ' If the old finished file cannot be deleted, the target
                                        ' gets a random suffix before its extension, so the Move
                                        ' below does not collide with it.
                                        UpdateInfo.DownloadedFile = Path.Combine(Path.GetDirectoryName(UpdateInfo.DownloadedFile), Path.GetFileNameWithoutExtension(UpdateInfo.DownloadedFile) & Path.GetRandomFileName() & Path.GetExtension(UpdateInfo.DownloadedFile))
                                        Logger.Instance.[Error](ex)
                                    End Try

                                End If

                                IO.File.Move(UpdateInfo.DownloadedTempFile, UpdateInfo.DownloadedFile)
                                Logger.Instance.Warn(String.Format("Move:{0} To {1}", UpdateInfo.DownloadedTempFile, UpdateInfo.DownloadedFile))

                                ' After the rename, installation starts, and Exit Sub skips the
                                ' remaining attempts.
                                DecompressFile()
                                Exit Sub

                            Catch ex As Exception
                                Logger.Instance.[Error](ex)
                            End Try

                        Else
                            Logger.Instance.Warn(String.Format("文件下载失败,Current:{0} target{1}", fileinfo.Length, remoteFileSize))
                            If i >= 3 Then
                                UpdateState("文件下载失败")
                            End If

                        End If

                    End If

                Catch ex As Exception
                    Logger.Instance.[Error](ex)
                    If mStream IsNot Nothing Then mStream.Close()
                    ' For an HTTP error status, such as a rejected range, the partial file is
                    ' deleted, so the next attempt starts from zero instead of repeating the same
                    ' range.
                    If ex.GetType().ToString() = "System.Net.WebException" AndAlso CType(ex, WebException).Status = WebExceptionStatus.ProtocolError Then
                        Try

                            If mStream IsNot Nothing Then
                                mStream.Close()
                                IO.File.Delete(UpdateInfo.DownloadedTempFile)
                            End If

                        Catch exc As Exception
                        End Try

                    End If

                    ' Errors from the first three attempts are only logged, and the loop retries.
                    ' The fourth error is shown, and the process ends.
                    If i >= 3 Then
                        UpdateState(ex.Message)
                    End If
                End Try

            Catch ex As Exception
                Logger.Instance.[Error](ex)
                UpdateState(ex.Message)
            End Try

        Next
    End Sub

    Private Sub DecompressFile()
        Try
            ' Runs CheckAppClose on the UI thread because it updates the label and progress bar.
            ' If the Invoke fails, the process ends.
            Invoke(New UpdateDelegate(Sub() CheckAppClose()))
        Catch ex As Exception
            End
        End Try
    End Sub

#Region "关闭所有进程"

    Private Sub CheckAppClose()
        Logger.Instance.Info("CheckAppClose")
        lbState.Text = "正在安装更新..."
        pbDownFile.Style = ProgressBarStyle.Marquee

        Try
            ' Only processes whose main module path equals ExecutablePath exactly are killed, so
            ' the files can be replaced. Other processes with the same name are left alone.
            Dim ps As Process() = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(UpdateInfo.ExecutablePath))

            If ps.Length > 0 Then
                For Each p As Process In ps
                    If p.MainModule.FileName = UpdateInfo.ExecutablePath Then
                        p.Kill()
                        Logger.Instance.Warn(String.Format("Kill:{0}", p.MainModule.FileName))
                    End If
                Next
            End If

        Catch ex As Exception
            Logger.Instance.[Error](ex)
        End Try

        ' Installation runs on another worker. Its RunWorkerCompleted handler is 更新完成, which
        ' cleans up and ends the updater whatever the outcome.
        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, AddressOf 普通更新软件
        AddHandler worker.RunWorkerCompleted, AddressOf 更新完成
        worker.RunWorkerAsync()
    End Sub

#End Region

    Private Sub 更新完成(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Logger.Instance.Info("RunWorkerCompleted")
        ' Both the partial and the finished download are removed, so a later run starts a fresh
        ' download.
        Utils.DeleteFile(UpdateInfo.DownloadedTempFile)
        Utils.DeleteFile(UpdateInfo.DownloadedFile)

        End
        Process.GetCurrentProcess().Kill()
    End Sub

    Private Sub WindowsInst()
        Try
            Dim ps As Process() = Process.GetProcessesByName(Path.GetFileName(UpdateInfo.ExecutablePath))

            If ps IsNot Nothing AndAlso ps.Length > 0 Then
                For Each p As Process In ps
                    p.Kill()
                Next
            End If

        Catch ex As Exception
        End Try

        Try
            Dim installer As New Process()

            installer.StartInfo.FileName = UpdateInfo.DownloadedFile

            ' Only the values S and SILENT add a switch, as /S or /SILENT. Any other InstallType
            ' runs the installer with no arguments.
            If UpdateInfo.InstallType = "S" OrElse UpdateInfo.InstallType = "SILENT" Then
                installer.StartInfo.Arguments = "/" & UpdateInfo.InstallType.ToUpper
            End If

            Logger.Instance.Info(String.Format("{0} {1}", installer.StartInfo.FileName, installer.StartInfo.Arguments))

            installer.Start()
            installer.WaitForExit()

            Logger.Instance.Info(String.Format("ExitCode:{0}", installer.ExitCode))

            ' A non-zero exit code reruns the installer with no arguments, so the user can finish
            ' interactively. The application is then started, and the updater ends.
            If installer.ExitCode <> 0 Then
                MsgBox(String.Format("安装失败,ExitCode:{0}{1}", installer.ExitCode, "。"), MsgBoxStyle.Critical, "软件版本更新")
                installer.StartInfo.Arguments = Nothing
                installer.Start()
                installer.WaitForExit()
                Process.Start(UpdateInfo.ExecutablePath)
                End
            End If

            ' Reached only when the installer returned exit code 0.
            Process.Start(UpdateInfo.ExecutablePath)
            Logger.Instance.Info(String.Format("start exe{0}", UpdateInfo.ExecutablePath))

        Catch ex As Exception
            Logger.Instance.[Error](ex)
            UpdateState(ex.Message)
        End Try

    End Sub

    Private Sub StartApp()
        Try
            ' ExtractFiles reports its own errors only to the log, so the application is restarted
            ' here even if nothing was extracted.
            ExtractFiles()

            Process.Start(UpdateInfo.ExecutablePath)

            Logger.Instance.Info(String.Format("start exe{0}", UpdateInfo.ExecutablePath))
        Catch ex As Exception
            Logger.Instance.[Error](ex)
            UpdateState(ex.Message)
        End Try
    End Sub

    Private Sub ExtractFiles()
        Try
            Dim bHasZip7 As Boolean = IO.File.Exists(UpdateInfo.Zip7Path)

            If bHasZip7 Then
                ' 7-Zip command: x extracts with folder paths, -o sets the output folder to the
                ' application directory, and -y answers yes to overwrite prompts. Placeholder {1}
                ' is the archive and {0} is the folder.
                Dim args As String = String.Format("x ""{1}"" -o""{0}"" -y", Path.GetDirectoryName(UpdateInfo.ExecutablePath), UpdateInfo.DownloadedFile)

                Dim extractor As New Process()
                With extractor
                    With .StartInfo
                        .FileName = UpdateInfo.Zip7Path
                        .UseShellExecute = False
                        .RedirectStandardOutput = True
                        .RedirectStandardError = True
                        .CreateNoWindow = True
                        .Arguments = args
                    End With

                    Logger.Instance.Info(String.Format("{0} {1}", extractor.StartInfo.FileName, extractor.StartInfo.Arguments))

                    .Start()
                    ' Both redirected streams are read asynchronously so WaitForExit cannot stall
                    ' on a full output buffer.
                    .BeginOutputReadLine()
                    .BeginErrorReadLine()
                    .WaitForExit()

                    Logger.Instance.Info(String.Format("ExitCode:{0}", extractor.ExitCode))

                    Dim bDone As Boolean = .ExitCode = 0
                    If bDone Then
                        ' After a successful extraction, the 7-Zip executable itself is deleted.
                        Utils.DeleteFile(UpdateInfo.Zip7Path)
                    Else
                        Dim bRetry As Boolean = MsgBox("解压失败，是否重试？", MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, "软件版本更新") = MsgBoxResult.Retry
                        If bRetry Then
                            ' Each retry is a recursive call that repeats the full extraction.
                            ' Declining leaves the folder as the failed run left it.
                            ExtractFiles()
                        End If
                    End If
                End With
            End If

        Catch ex As Exception
            Logger.Instance.[Error](ex)
        End Try
    End Sub

    Private Sub 普通更新软件(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        InstallUpdate()
    End Sub

    Private Sub InstallUpdate()
        ' Selects installer mode or archive mode from the same FullUpdate flag that chose the .exe
        ' or .7z file name during download.
        Dim bforceUpdate As Boolean = UpdateInfo.FullUpdate
        If bforceUpdate Then
            WindowsInst()
        Else
            StartApp()
        End If
    End Sub

End Class
