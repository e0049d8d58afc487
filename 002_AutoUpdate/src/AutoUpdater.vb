' Downloads an update file while a window shows its progress and lets the user cancel. Once the
' window is shown, a BackgroundWorker runs StartDownload, which streams the HTTP response into the
' target file chunk by chunk. The shared counters downBytes and totalBytes feed
' UpdateDownloadStatus, which a shared Stopwatch limits to about once a second and which moves its
' changes onto the UI thread. DownloadFileCompleted does the cleanup both when the worker finishes
' and when the user confirms a cancel from FormClosing; after a successful download it closes the
' window with DialogResult OK.
Imports System.ComponentModel
Imports System.IO
Imports System.Net

Public Class AutoUpdater
    Private WC As WebClient = Nothing
    Private ui As UpdateInfo = Nothing
    Private httpWReq As HttpWebRequest = Nothing
    Private httpWRes As HttpWebResponse = Nothing
    Private newFile As Stream = Nothing
    Private totalDownloadedByte As Long = 0
    Private totalBytes As Long = 0
    Private downBytes As Long = 0
    Private timer As Stopwatch = Nothing

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Application.EnableVisualStyles()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Callable from any thread: a call from the worker thread posts itself back through
    ''' BeginInvoke without waiting, so the label changes later on the UI thread.
    ''' </summary>
    Private Sub DisplayText(ByVal s As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of String)(AddressOf DisplayText), s)
        Else
            lblDownloadStatus.Text = s
        End If
    End Sub

    ''' <summary>
    ''' Streams UpdateInfo.DownloadURL into UpdateInfo.DownloadedFile, as FrmUpdatePlus does.
    ''' </summary>
    Private Sub DownloadFile()
        httpWReq = CType(WebRequest.Create(UpdateInfo.DownloadURL), HttpWebRequest)
        ' Twenty seconds, given in milliseconds, to wait for GetResponse.
        httpWReq.Timeout = 20000
        httpWReq.Headers.Add("Accept-Language", Utils.GetHttpAcceptLanguage)
        httpWRes = CType(httpWReq.GetResponse(), HttpWebResponse)
        ' ContentLength is -1 when the server sends no length, and UpdateDownloadStatus then shows
        ' 0 percent instead of dividing by it.
        totalBytes = httpWRes.ContentLength
        newFile = New FileStream(UpdateInfo.DownloadedFile, FileMode.Create, FileAccess.Write)

        Dim stream As Stream = httpWRes.GetResponseStream()
        Dim buffer(1024 * 16) As Byte
        Dim readCount As Integer = stream.Read(buffer, 0, buffer.Length)
        While readCount > 0
            newFile.Write(buffer, 0, readCount)
            ' downBytes grows across chunks and is read by UpdateDownloadStatus; StartDownload
            ' sets it to zero before each run.
            downBytes += readCount
            DownloadProgressChanged()
            readCount = stream.Read(buffer, 0, buffer.Length)
        End While
        stream.Close()
        newFile.Close()
    End Sub

    Private Sub StartDownload()
        Logger.Instance.Info(String.Format("DownloadURL:{0} DownloadedFile:{1}", UpdateInfo.DownloadURL, UpdateInfo.DownloadedFile))
        downBytes = 0
        totalBytes = 0
        timer = Stopwatch.StartNew()
        DownloadFile()
        ' A last refresh after the loop, because the throttled updates inside it can miss up to a
        ' second of final bytes.
        UpdateDownloadStatus()
    End Sub

    Private Sub DoDownload(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        StartDownload()
    End Sub

    Private Sub DownloadProgressChanged()
        ' 1秒刷新一次
        If timer.ElapsedMilliseconds >= 1000 Then
            UpdateDownloadStatus()
            timer.Reset()
            timer.Start()
        End If
    End Sub

    Private Sub UpdateDownloadStatus()
        ' Integer division keeps the value in 0–100 for the progress bar; for example, 512000 of
        ' 2048000 bytes gives 51200000 \ 2048000 = 25.
        Dim percent As Integer = If(totalBytes > 0, CInt(downBytes * 100 \ totalBytes), 0)
        ' Invoke makes the worker wait until the progress bar has been set on the UI thread.
        Me.Invoke(New Action(Sub()
                                 progressbarDownloading.Style = ProgressBarStyle.Continuous
                                 progressbarDownloading.Value = percent
                             End Sub))
        DisplayText(String.Format(Lang.GetLang("DownloadStatus", "{0}/{1},{2}%"),
                                  Utils.FormatSizeFromByte(downBytes, 2), Utils.FormatSizeFromByte(totalBytes, 2), percent))
    End Sub

    ''' <summary>
    ''' Closes what the download opened. From FormClosing (Nothing, Nothing) the window is already
    ''' closing; from the worker, an error stays shown and a finished download closes the window
    ''' without the question.
    ''' </summary>
    Private Sub DownloadFileCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Each object is checked because a cancel can come before DownloadFile has created it.
        If timer IsNot Nothing Then timer.Stop()
        If newFile IsNot Nothing Then newFile.Close()
        If httpWRes IsNot Nothing Then httpWRes.Close()
        If httpWReq IsNot Nothing Then httpWReq.Abort()
        ' e is Nothing only for the call from FormClosing, which needs this cleanup but has no
        ' worker result to handle.
        If e Is Nothing Then Return

        ' The worker may complete off the UI thread, after a Cancel has closed the window.
        Try
            If e.Error IsNot Nothing Then
                Logger.Instance.[Error](e.Error)
                DisplayText(e.Error.Message)
            Else
                Logger.Instance.Info(String.Format("Downloaded:{0}/{1}", downBytes, totalBytes))
                Me.Invoke(New Action(Sub()
                                         RemoveHandler Me.FormClosing, AddressOf AutoUpdater_FormClosing
                                         ' Only this path sets OK, so code that shows the window
                                         ' can tell a finished download apart from a cancel.
                                         Me.DialogResult = DialogResult.OK
                                         Me.Close()
                                     End Sub))
            End If
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub AutoUpdater_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If MsgBox(Lang.GetLang("ConfirmCancelUpgrade", ""), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Lang.GetLang("ConfirmCancelUpgradeTitle", "")) = MsgBoxResult.No Then
            ' Cancelling the close leaves the window open and the download still running.
            e.Cancel = True
        Else
            Logger.Instance.Info(String.Format("Cancel download of ui.GetDownloadURL(). Down:{0} total:{1}", downBytes, totalBytes))
            DownloadFileCompleted(Nothing, Nothing)
        End If
    End Sub

    Private Sub AutoUpdater_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Lang.Load(UpdateInfo.Language)
        Me.Text = String.Format(Lang.GetLang("AutoUpdaterTitle", "{0}"), UpdateInfo.ProductName)
        lblDownloading.Text = Lang.GetLang("Downloading", "")
        buttonCancel.Text = Lang.GetLang("Cancel", "")
    End Sub

    Private Sub AutoUpdater_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The worker starts once the window is shown, and its completion event goes to
        ' DownloadFileCompleted.
        Dim bgw As New System.ComponentModel.BackgroundWorker()
        AddHandler bgw.DoWork, AddressOf DoDownload
        AddHandler bgw.RunWorkerCompleted, AddressOf DownloadFileCompleted
        bgw.RunWorkerAsync()
        Me.TopMost = False
    End Sub
End Class
