Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Partial Public Class FrmUpdate
	Private Delegate Sub StatusTextHandler(ByVal text As String)
	Private Delegate Sub BusyStateHandler(ByVal isDone As Boolean)
	Private Delegate Sub ProgressHandler(ByVal percent As Integer) 'Ham nay dung de cap nhat tien trinh update
	Private FileDownload As String = "" 'Kieu string nay dung de chua tam dia chi cua file download
	'Bien nay la doi tuong webclient dung de download file
	Private webClient As Net.WebClient = Nothing

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

    ''' <summary>
    ''' Ham xu ly khi nhan nut Update
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
        Dim updateThread As System.Threading.Thread
        btnUpdate.Enabled = False
        btnCancel.Enabled = False

        updateThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf StartUpdate))
        updateThread.IsBackground = True
        updateThread.Start()
    End Sub
    ''' <summary>
    ''' Tien trinh cho nut cancel
    '''  Neu nguoi dung huy bo khong cap nhat du lieu ve nua
    '''  thi tien cancel Form luon 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
#Region " My Custom Procedure "
	''' <summary>
	''' Ham xu ly khi Form load
	''' </summary>
	''' <remarks></remarks>
	Private Sub FrmUpdate_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		FileDownload = Path.Combine(Path.GetTempPath(), String.Format("{0}", Utils.MD5(UpdateInfo.DownloadURL & UpdateInfo.DownloadVersion, 32)))
		Dim updater As String
		updater = Application.StartupPath & "\Updater.exe"
		Dim update As String
		update = Application.StartupPath & "\Updater.exe"
		Dim noupdate As String
		noupdate = Application.StartupPath & "\Updater.exe"
		If File.Exists(updater) Then
			Me.imgUpdate.Image = Icon.ExtractAssociatedIcon(updater).ToBitmap()
		ElseIf File.Exists(update) Then
			Me.imgUpdate.Image = Icon.ExtractAssociatedIcon(update).ToBitmap()
		ElseIf File.Exists(noupdate) Then
			Me.imgUpdate.Image = Icon.ExtractAssociatedIcon(noupdate).ToBitmap()
		End If

		If Not String.IsNullOrEmpty(UpdateInfo.DownloadURL) Then
			Me.pbDownFile.Style = ProgressBarStyle.Continuous
			SetStatusText("Update new ..." & UpdateInfo.DownloadVersion)
			Me.btnUpdate.Enabled = True
		End If

		Me.webBrowser1.ScriptErrorsSuppressed = False
	End Sub ' FrmUpdate_Load
	''' <summary>
	''' xu ly tien trinh thoat
	''' </summary>
	''' <remarks></remarks>
	Private Sub FrmUpdate_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Try
			webClient.CancelAsync()
			' Application.Exit raises Closing on this form again; Mono does not stop that re-entry.
			RemoveHandler MyBase.Closing, AddressOf FrmUpdate_Closing
			Application.Exit()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Ham nay dung de an Form khi download xong
	''' </summary>
	''' <param name="isDone"></param>
	''' <remarks></remarks>
	Private Sub SetBusyState(ByVal isDone As Boolean)
		If isDone = True Then
			Me.Hide()
		End If
	End Sub


    ''' <summary>
    ''' Ham cap nhat gia tri cua progressbar
    ''' </summary>
    ''' <param name="percent"></param>
    ''' <remarks></remarks>
    Private Sub UpdateProgressValue(ByVal percent As Integer)
		Try
			pbDownFile.Value = percent
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Ham cap nhat trang thai
	''' </summary>
	''' <param name="text"></param>
	''' <remarks></remarks>
	Private Sub SetStatusText(ByVal text As String)
		lbState.Text = text
	End Sub

    Private Sub OnDownloadFinished(Optional ByVal isDone As Boolean = True)
		Me.BeginInvoke(New StatusTextHandler(AddressOf SetStatusText), "Downloading file update...")
		Me.BeginInvoke(New BusyStateHandler(AddressOf SetBusyState), True)
	End Sub

#End Region
    ''' <summary>
    ''' Ham download file update
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartUpdate()

		Dim lock_ As New AutoResetEvent(False)
        Try
            webClient = New System.Net.WebClient
			If webClient.IsBusy Then
				webClient.CancelAsync()
			End If
            AddHandler webClient.DownloadProgressChanged, AddressOf webClient_DownloadProgressChanged
            AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
			webClient.DownloadFileAsync(New Uri(UpdateInfo.DownloadURL), FileDownload, lock_)
            lock_.WaitOne()
			lock_.Close()
        Catch ex As Exception
			MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ham xu ly khi download file xong
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub webClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As ComponentModel.AsyncCompletedEventArgs)
        RemoveHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted

        Dim lock_ As Threading.EventWaitHandle
        Try
            If IsNothing(e.Error) AndAlso Not e.Cancelled Then
                Me.OnDownloadFinished(True)
                UpdaterLauncher.UpdaterStartup.WaitSeconds(1)
                ' Su kien nay chay tren thread khac: dong Form tren thread giao dien
                Me.Invoke(New MethodInvoker(AddressOf Me.Close))
            ElseIf Not IsNothing(e.Error) Then
                MessageBox.Show(e.Error.Message)
            Else
                MessageBox.Show("System is too late ???")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            lock_ = CType(e.UserState, Threading.EventWaitHandle)
            lock_.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Ham xu ly tien trinh download
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub webClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Try
			Me.BeginInvoke(New ProgressHandler(AddressOf UpdateProgressValue), e.ProgressPercentage)

			Dim StateDetails As String
			StateDetails = String.Format("Update Pack = {0}/{1}", StringHelper.GetFileSize(e.BytesReceived), StringHelper.GetFileSize(e.TotalBytesToReceive))
            Me.BeginInvoke(New StatusTextHandler(AddressOf SetStatusText), StateDetails)
        Catch ex As Exception
        End Try
    End Sub

End Class
