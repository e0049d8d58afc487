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

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub DisplayText(ByVal s As String)
    End Sub

    Private Sub DownloadFile()
    End Sub

    Private Sub StartDownload()
    End Sub

    Private Sub DoDownload(ByVal sender As Object, ByVal e As DoWorkEventArgs)

    End Sub

    Private Sub DownloadProgressChanged()

    End Sub

    Private Sub UpdateDownloadStatus()
    End Sub

    Private Sub DownloadFileCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Every close asks first. No keeps the form open; Yes logs progress and ends the download.
    ''' </summary>
    Private Sub AutoUpdater_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If MsgBox(Lang.GetLang("ConfirmCancelUpgrade", ""), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Lang.GetLang("ConfirmCancelUpgradeTitle", "")) = MsgBoxResult.No Then
            e.Cancel = True
        Else
            Logger.Instance.Info(String.Format("Cancel download of ui.GetDownloadURL(). Down:{0} total:{1}", downBytes, totalBytes))
            ' Both arguments are Nothing, so DownloadFileCompleted must accept a null sender and
            ' event args.
            DownloadFileCompleted(Nothing, Nothing)
        End If
    End Sub

    Private Sub AutoUpdater_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    End Sub

    Private Sub AutoUpdater_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Started from Shown so the window is visible first. DoDownload runs off the UI thread.
        Dim bgw As New System.ComponentModel.BackgroundWorker()
        AddHandler bgw.DoWork, AddressOf DoDownload
        bgw.RunWorkerAsync()
        ' The designer opens the form TopMost so it appears in front; this releases it afterwards.
        Me.TopMost = False
    End Sub
End Class
