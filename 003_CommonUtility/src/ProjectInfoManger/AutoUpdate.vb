Imports CommonUtility.ProjectInfoManger.AppInfo
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Xml.XPath
Imports System.Threading
Imports System.Threading.Thread
Imports CompanyComm.Common

Namespace ProjectInfoManger

''' <summary>
''' Checks a server for a newer version of the running application and, if one is found, starts a
''' separate updater program. CheckUpdateNew clears the status flags and starts a worker thread that
''' runs ThreadUpdate, which calls LoadUpdateConfig to read an XML manifest from Urls.Update into
''' the shared UpInfo. A WinForms timer then polls every two seconds on the UI thread until the
''' worker sets UpdateConfigLoadComplete. When hasNewVersion is set, Tmr_Tick passes UpInfo fields
''' to the updater as command-line arguments. The worker and the timer share no other channel than
''' UpInfo and these two flags.
''' </summary>
Public Class AutoUpdate

	''' <summary>
	''' Filled from the manifest by LoadUpdateConfig, plus the running executable's name and path;
	''' manifest fields with no matching node become an empty string or False.
	''' </summary>
	Public Structure UpdateInfo
		Public LastUpdateTime As String
		Public IsSelectUpdate As Boolean

		Public Version As String
		Public MD5 As String
		Public DownloadedFile As String

		Public DownloadURL As String
		Public ExecutablePath As String
		Public ProductIdentify As String

		''' <summary>
		''' 本次是否需要拷贝所有文件
		''' </summary>
		''' <remarks></remarks>
		Public FullUpdate As Boolean
		Public Zip7Path As String
		Public OpenUrl As String

		Public Changelog As String
		Public DownloadVersion As String
		Public UInstall As Boolean
		Public InstallType As String
		Public Language As String

	End Structure

	''' <summary>
	''' Rebuilt only when a newer version is found; ProductIdentify and ExecutablePath are rewritten
	''' on every load that gets past the download call.
	''' </summary>
	Public Shared UpInfo As UpdateInfo
	'是否加载完成
	Private Shared UpdateConfigLoadComplete As Boolean
	' Determines whether new version is available
	Private Shared hasNewVersion As Boolean
	''' <summary>
	''' When True, the default, a check that finds nothing shows no message; when False, the user is
	''' told there is no update.
	''' </summary>
	Public Shared isAutoUpdate As Boolean = True

	''' <summary>
	''' 读取服务器更新配置
	''' </summary>
	''' <returns>有新版本时返回True</returns>
	''' <remarks></remarks>
	Private Shared Function LoadUpdateConfig() As Boolean
		' Stays False unless the server version is strictly higher; errors inside the Try are
		' swallowed here, but a failure of OpenRead reaches ThreadUpdate.
		LoadUpdateConfig = False
		Dim request As WebClient = New WebClient()
		Dim responseStream As System.IO.Stream
		responseStream = request.OpenRead(Urls.Update)
		If Not responseStream Is Nothing AndAlso responseStream.CanRead Then
			Dim xmlDoc As XmlDocument = New XmlDocument()
			xmlDoc.XmlResolver = Nothing
			Try
				xmlDoc.Load(responseStream)
				Dim versionNode As XmlNode
				Dim xmlNode As XmlNode

				' Each lookup searches the whole document for a child of the element named by
				' StringToUpperOne applied to Companys.GetDomain.
				versionNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/version")
				If Not versionNode Is Nothing AndAlso Not AppInfo.Version Is Nothing Then
					Dim serverVersion As String = versionNode.InnerText.Trim()
					Dim currentVersion As String = AppInfo.Version.Trim()
					' Compared as System.Version, so "1.10.0" is newer than "1.9.0", unlike a
					' string compare; text that is not a valid version throws into the Catch
					' below, leaving False.
					If New Version(currentVersion) < New Version(serverVersion) Then
						LoadUpdateConfig = True
					End If

					If LoadUpdateConfig Then
						UpInfo = New UpdateInfo()

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/diskurl")
						UpInfo.DownloadURL = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")
						UpInfo.DownloadVersion = versionNode.InnerText.Trim()

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/date")
						UpInfo.LastUpdateTime = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/Productname")
						' A missing Productname node counts as True; a present one must read
						' "True" or "False", in any case, or Convert throws.
						UpInfo.IsSelectUpdate = xmlNode Is Nothing OrElse Convert.ToBoolean(xmlNode.InnerText.Trim())

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/fullupdate")
						' A missing node means False; CBool also takes numbers, so "1" gives True.
						UpInfo.FullUpdate = xmlNode IsNot Nothing AndAlso CBool(xmlNode.InnerText.Trim())

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/installtype")
						UpInfo.InstallType = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/open7zpath")
						UpInfo.Zip7Path = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/filemd5")
						UpInfo.MD5 = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")

						xmlNode = xmlDoc.SelectSingleNode("//" & StringHelper.StringToUpperOne(Companys.GetDomain) & "/changelogs")
						UpInfo.Changelog = If(xmlNode IsNot Nothing, xmlNode.InnerText.Trim(), "")
					End If
				End If
			Catch e As Exception

			End Try
		End If
		UpInfo.ProductIdentify = Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
		UpInfo.ExecutablePath = System.Windows.Forms.Application.ExecutablePath
	End Function


	''' <summary>
	''' 检查是否有新版本
	''' </summary>
	''' <remarks></remarks>
	Public Shared Sub CheckUpdateNew()
		Dim updateThr As Thread = New Thread(AddressOf ThreadUpdate)
		' Flags are reset before the worker starts, so the timer never sees a result left over
		' from an earlier call.
		UpdateConfigLoadComplete = False
		hasNewVersion = False
		updateThr.Start()
		Dim tmr = New System.Windows.Forms.Timer
		AddHandler tmr.Tick, AddressOf Tmr_Tick
		' Ticks run on the UI thread, so message boxes and Process.Start happen there and not on
		' the worker.
		tmr.Interval = 2000
		tmr.Start()
	End Sub

	''' <summary>
	''' 获取服务器更新信息
	''' </summary>
	''' <remarks></remarks>
	Private Shared Sub ThreadUpdate()

		Dim errorStr = String.Empty
		Try

			hasNewVersion = LoadUpdateConfig()
		Catch ex As System.Net.WebException
			errorStr = "获取服务器更新信息-错误 "
		Catch ex As FileNotFoundException
			errorStr = "未找到更新文件"
		Catch ex As XmlException
			errorStr = "解析Xml错误"
		Catch ex As XPathException
			errorStr = "XPath错误"
		Catch ex As Exception
			errorStr = "未知错误"
		Finally
			String.IsNullOrEmpty(errorStr)
			' Set in Finally so the timer stops polling even when loading failed; hasNewVersion
			' then keeps the False set by CheckUpdateNew.
			UpdateConfigLoadComplete = True
		End Try
	End Sub

	Private Shared Sub Tmr_Tick(ByVal sender As Object, ByVal e As Object)
		' Until the worker is done, each tick does nothing.
		If UpdateConfigLoadComplete Then
			Dim tmr As System.Windows.Forms.Timer = TryCast(sender, System.Windows.Forms.Timer)

			If tmr IsNot Nothing Then
				' Stopped on the first completed tick, so the updater is started at most once per
				' check.
				tmr.Stop()
				tmr.Dispose()
			End If

			If hasNewVersion Then
				Dim updateExe As String = System.Windows.Forms.Application.StartupPath & "/IOOBDBUSCOM.exe"

				If Not File.Exists(updateExe) Then
					XFormMsgBox.ShowWindow(LangHelper.GetLang("未找到更新程序", "未找到更新程序"), ClsMaterials.GenI(), LangHelper.GetLang("", ""))
				Else
					' Each key:value pair ends with ";" and productId carries the download URL,
					' for example "productId:<url>;version:2.1.0;...;fullupdate:True;".
					Dim shellStr = "productId:" & UpInfo.DownloadURL & ";" &
								   "version:" & UpInfo.DownloadVersion & ";" &
								   "updateExe:" & UpInfo.ExecutablePath & ";" &
								   "produceName:" & UpInfo.ProductIdentify & ";" &
								   "name:" & AppInfo.ProductName & ";" &
								   "oldVersion:" & AppInfo.Version & ";" &
								   "type:" & UpInfo.InstallType & ";" &
								   "updatetime:" & UpInfo.LastUpdateTime & ";" &
								   "fullupdate:" & UpInfo.FullUpdate & ";"

					Try
						Dim startInfo As New System.Diagnostics.ProcessStartInfo
						startInfo.FileName = updateExe
						startInfo.Arguments = shellStr
						System.Diagnostics.Process.Start(startInfo)
					Catch ex As Exception
						XFormMsgBox.ShowWindow(LangHelper.GetLang("检查更新", "检查更新"), ClsMaterials.GenI(), LangHelper.GetLang("", ""))
					End Try
				End If
			ElseIf Not AutoUpdate.isAutoUpdate Then
				' Reached only when no newer version was found and isAutoUpdate is False.
				XFormMsgBox.ShowWindow(LangHelper.GetLang("暂无更新", "暂无更新"), ClsMaterials.GenI(), LangHelper.GetLang("", ""))
			End If

		End If
	End Sub

End Class

End Namespace
