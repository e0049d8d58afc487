' Revokes a registered installation when its registration code appears on a block list published
' by the server. CheckLicenseBlockNew starts a background thread that downloads an XML document,
' reads this product's RegisterInfo flag and its comma-separated LicenseBlock text, and fills
' LicenseCode. The thread sets flagBlock when it finishes, whether it succeeds or fails. A Windows
' Forms timer polls that flag every six seconds. Once the flag is set, a matching registration
' code causes a license-state write to the registry, a message, and application exit.
Imports System.Xml
Imports System.Windows.Forms

Namespace LicenseMgr
    Public Class AutoLicenseBlock
        Public Shared LicenseBlock As String
        ''' <summary>
        ''' Keeps its previous value when the RegisterInfo node is absent, because it is only
        ''' assigned when the node is found.
        ''' </summary>
        Public Shared IsSelectBlock As Boolean
        Public Shared ProductNameBlock As String
        Public Shared LicenseCode As List(Of String) = New List(Of String)
        ''' <summary>
        ''' Set to False before the worker starts and to True in GetLicence's Finally; the timer
        ''' does nothing until then.
        ''' </summary>
        Private Shared flagBlock As Boolean
        Private Shared isLimitedBlock As Boolean
        Private Shared isInitBlock As Boolean = True
#Region "检测授权"
        ''' <summary>
        ''' Returns True only when RegisterInfo is true and a LicenseBlock node exists. Parse errors
        ''' inside the Try are swallowed and give False, while OpenRead errors propagate to
        ''' GetLicence.
        ''' </summary>
        Private Shared Function CheckLicense() As Boolean
            Dim isLimited As Boolean
            ' Whitespace is removed so the name can be an XPath element name, e.g. "My App"
            ' becomes "MyApp".
            ProductNameBlock = StringFilterBlock(CommonUtility.ProjectInfoManger.AppInfo.ProductName)
            isLimited = False

            Dim webClient As New System.Net.WebClient

            Dim myStream As System.IO.Stream = webClient.OpenRead(CommonUtility.ProjectInfoManger.Urls.SerialNumberBlock & "")
            If myStream IsNot Nothing Then
                If myStream.CanRead Then
                    Dim _xmlRoot As New XmlDocument()
                    ' With no resolver, loading does not fetch external entities or DTDs.
                    _xmlRoot.XmlResolver = Nothing
                    Try
                        _xmlRoot.Load(myStream)
                        Dim _configNode As XmlNode = _xmlRoot.SelectSingleNode("/" & StringHelper.StringToUpperOne(CommonUtility.ProjectInfoManger.Companys.GetDomain) & "/" & ProductNameBlock & "/RegisterInfo")

                        If _configNode IsNot Nothing Then
                            ' Convert.ToBoolean accepts only "True"/"False" ignoring case; other
                            ' text throws and is swallowed by the empty Catch.
                            IsSelectBlock = Convert.ToBoolean(_configNode.InnerText)
                        End If
                        If IsSelectBlock Then
                            Dim nodeIsLimied As XmlNode = _xmlRoot.SelectSingleNode("/" & StringHelper.StringToUpperOne(CommonUtility.ProjectInfoManger.Companys.GetDomain) & "/" & ProductNameBlock & "/LicenseBlock")
                            If nodeIsLimied IsNot Nothing Then
                                LicenseBlock = nodeIsLimied.InnerText
                                ConvertLicenseBlock(LicenseBlock)
                                isLimited = True
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
            Return isLimited
        End Function

        Private Shared Function StringFilterBlock(ByVal a As Object) As String
            ' DirectCast succeeds for a String argument; other types throw InvalidCastException.
            Return New String(DirectCast(a, IEnumerable(Of Char)).Where(Function(x) Not Char.IsWhiteSpace(x)).ToArray())
        End Function

        ''' <summary>
        ''' Entries are not trimmed here, e.g. "AB, cd" stores "AB" and " cd"; ContainsLicenseBlock
        ''' trims when comparing.
        ''' </summary>
        Private Shared Function ConvertLicenseBlock(ByVal serialNumber As Object) As Boolean
            Dim flags As Boolean
            If serialNumber Is Nothing Then
                flags = False
            Else
                LicenseCode.Clear()
                Dim strs As String() = DirectCast(serialNumber, String).Split(","c)
                Dim length As Integer = strs.Length - 1
                Dim i As Integer
                i = 0
                While i <= length
                    LicenseCode.Add(strs(i))
                    i += 1
                End While
                flags = True
            End If
            Return flags
        End Function

        ''' <summary>
        ''' Null or empty input returns False without scanning, so an empty list entry can never
        ''' match.
        ''' </summary>
        Private Shared Function ContainsLicenseBlock(ByVal licenseText As Object) As Boolean
            Dim found As Boolean
            If Not String.IsNullOrEmpty(DirectCast(licenseText, String)) Then
                Dim length As Integer = LicenseCode.Count - 1
                Dim i As Integer
                i = 0
                While i <= length
                    If String.Compare(LicenseCode(i).ToLower().Trim(), DirectCast(licenseText, String).ToLower().Trim()) = 0 Then
                        found = True
                        Exit While
                    End If
                    i += 1
                End While
            End If
            Return found
        End Function

        Public Shared Sub CheckLicenseBlockNew()
            Dim registerFlags As Boolean
            registerFlags = CommonUtility.ProjectInfoManger.AppInfo.IsRegister
            ' Unregistered installations never contact the server.
            If Not registerFlags Then Return
            Dim workThreadBlock As Threading.Thread = New Threading.Thread(AddressOf GetLicence)
            flagBlock = False
            workThreadBlock.Start()
            ' The timer is created on the calling thread, so Tick runs there through the message
            ' loop rather than on the worker.
            Dim licenseTimer As New Windows.Forms.Timer()
            AddHandler licenseTimer.Tick, AddressOf AppCloseBlock
            licenseTimer.Interval = 6000
            licenseTimer.Start()
        End Sub

        Private Shared Sub GetLicence()
            Dim errMsgBlock As String = String.Empty
            Try
                isLimitedBlock = CheckLicense()
            Catch ec As System.Net.WebException
                errMsgBlock = "检查授权（未连接网络）！"
            Catch e1 As System.IO.FileNotFoundException
                errMsgBlock = "检查授权（授权文件丢失）！"
            Catch ex As Xml.XmlException
                errMsgBlock = "检查授权（授权文件丢失）！"
            Catch ex As Xml.XPath.XPathException
                errMsgBlock = "检查授权（无法定位错误）！"
            Catch e As Exception
                errMsgBlock = "检查授权（未知错误）！"
            Finally
                ' Runs on every exit path, so the timer always proceeds; isLimitedBlock stays
                ' False after an exception, and errMsgBlock is never shown.
                flagBlock = True
            End Try
        End Sub

        Private Shared Sub AppCloseBlock(ByVal sender As Object, ByVal e As EventArgs)
            Dim workThreadIsBusy As Boolean = flagBlock
            ' The timer keeps ticking until the worker has finished.
            If Not workThreadIsBusy Then Return

            Dim licenseTimer As Windows.Forms.Timer = TryCast(sender, Windows.Forms.Timer)
            If licenseTimer IsNot Nothing Then
                ' Stopping and disposing makes the result handled only once.
                licenseTimer.Stop()
                licenseTimer.Dispose()
            End If

            Dim isLimited As Boolean = isLimitedBlock
            If isLimited Then
                If ContainsLicenseBlock(CommonUtility.LicenseMgr.ActivateKeys.RegisterMgr.RegCodeText) Then

                    Try
                        Dim MyReg As New RegistryKeys("CM")
                        MyReg.CreateRegKey(CommonUtility.ProjectInfoManger.AppInfo.GetKeyPathReg)
                        ' Registry failures are ignored so the message and exit still happen.
                        MyReg.SetRegVal(CommonUtility.ProjectInfoManger.AppInfo.GetKeyPathReg, CommonUtility.LicenseMgr.ActivateKeys.RegisterMgr.KeyName_License_State, CStr(1000))

                    Catch ex As Exception

                    End Try

                    MessageBox.Show("您的软件授权序列号已经失效！" & vbNewLine & "请重新从官方网站：" & CommonUtility.ProjectInfoManger.Companys.GetDomain & CommonUtility.ProjectInfoManger.Companys.DomainExt, "授权过期提示")
                    ' Runs only after the user closes the modal message box.
                    Windows.Forms.Application.Exit()
                End If
            End If
        End Sub


#End Region
    End Class


End Namespace
