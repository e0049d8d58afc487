' Holds process-wide product, vendor and URL settings in shared fields that Init fills from a
' domain choice and the product table, plus per-instance environment details used for reporting.
' Init must run before the version, link and URL values are read, because until then they are
' empty or at defaults. It sets the vendor strings first, then appends product-specific file names
' to the base URLs, builds the purchase URL, and derives a LinkID only if none was set. Instance
' members read the OS identifier, screen size, OS version and an INI-configured app type.
Imports CommonUtility.LicenseMgr

Namespace ProjectInfoManger

    Public Class AppInfo
        Private _guid As String
        Private _appType As String

        Public Shared ProductName As String = "Product"
        Public Shared CreateTime As String
        Public Shared Version As String
        Public Shared IsFree As Boolean = False
        Public Shared IsRegnow As Boolean = True

        Public Shared ProductBuyID As String = "000"
        Public Shared ProductType As String = "Standard"
        Public Shared RegistryName As String
        Public Shared VendorID As String
        Public Shared VersionType As String
        Public Shared LinkID As String

        Public Shared IsRegister As Boolean

        Public Shared Property LicenseSaveLocation As enumLicenseLocation = enumLicenseLocation.locationFileForCurrentUser
        Public Shared Property ActivateType As enumAppActivateType

        Public ReadOnly Property GUID As String
            Get
                Return _guid
            End Get
        End Property

        Public Shared IsTrial As Boolean 'NFR. ,test,trial,full version,TestFullVersion, fullVersion.

        ''' <summary>
        ''' If DomainsID matches neither branch, Companys and Urls keep whatever values they already
        ''' held, and the concatenations below build on those.
        ''' </summary>
        Public Shared Sub Init(ByVal DomainsID As Companys.enumDomainsID, appID As Products.AppNameEnum, langName As String, Optional appType As String = "")
            If DomainsID = Companys.enumDomainsID.ixvitro Then
                Companys.Name = "Vendor One"
                Companys.DomainExt = "one"
                VendorID = "zalmelix"
                Urls.HomePage = "zalmelixUrl"
                Urls.Support = "zalmelixSupport"
                Urls.Update = "zalmelixUpdate"
                Urls.Release = "zalmelixRelease"
                Urls.Store = "zalmelixBuy"
            ElseIf DomainsID = Companys.enumDomainsID.drabeto Then
                Companys.Name = "Vendor Two"
                Companys.DomainExt = "two"
                VendorID = "vendor"
                Urls.HomePage = "HomeUrl"
                Urls.Support = "SupportUrl"
                Urls.Update = "UpdateUrl"
                Urls.Release = "ReleaseUrl"
                Urls.Store = "BuyUrl"
            End If

            ' This runs before the product's update file is appended below, so SerialNumberBlock
            ' keeps the bare base update URL.
            Urls.SerialNumberBlock = Urls.Update

            Dim m_ProductInfo = Products.GetProductInfo(appID)

            ProductName = m_ProductInfo.ProductName
            CreateTime = m_ProductInfo.CreateTime
            Version = m_ProductInfo.Version
            ProductBuyID = m_ProductInfo.ProductBuyID

            Urls.Product = Urls.HomePage & "/" & m_ProductInfo.ProductUrl
            ' These append to the base values set above, so Update and Store end up as the base
            ' URL followed by the product's file names.
            Urls.Update = Urls.Update & m_ProductInfo.UpdateFile
            Urls.Store = Urls.Store & m_ProductInfo.buynowFile

            BuyInfo.Initialize()
            ' The purchase URL is the checkout base returned for this checkout type with
            ' ProductBuyID appended directly.
            Urls.Purchase = BuyInfo.getBuyNowUrl(BuyInfo.CheckoutType.payproglobal) & ProductBuyID

            ' Processes pending Windows messages so the UI can repaint during initialisation.
            System.Windows.Forms.Application.DoEvents()

            ' A LinkID assigned before Init is kept. For example, ProductBuyID "123" and Version
            ' "2.1.0" give "Home-123-210-" followed by the domain and its extension.
            If String.IsNullOrEmpty(LinkID) Then
                LinkID = "Home-" & ProductBuyID & "-" & CStr(CStr(AppInfo.Version).Replace(".", "")).Trim() & "-" & Companys.GetDomain & Companys.DomainExt
            End If
        End Sub

        Public Shared ReadOnly Property GetKeyPathReg As String
            Get
                ' With Companys.Name "Co" and ProductName "App" this gives "Software\Co\App". It
                ' reflects Init only if read after Init has run.
                Return "Software\" & Companys.Name & "\" & ProductName
            End Get
        End Property

        Public Shared ReadOnly Property CompanyName As String
            Get
                Return Companys.Name
            End Get
        End Property

        Public Shared ReadOnly Property CopyRight As String
            Get
                Return Companys.CopyRight
            End Get
        End Property

        ''' <summary>
        ''' Init changes only the members of this object and never replaces it.
        ''' </summary>
        Public Shared ReadOnly Property Urls As Urls

        Public ReadOnly Property ShortVersion As String
            Get
                ' "2.1.0" becomes "210". This fails if Version has not been set by Init.
                Return AppInfo.Version.Replace(".", "").ToString()
            End Get
        End Property

        Public Shared ReadOnly Property VersionBuild As String
            Get
                ' Version and CreateTime joined by a dot, such as "2.1.0." followed by the build
                ' time string.
                Return AppInfo.Version & "." & AppInfo.CreateTime
            End Get
        End Property

        Public ReadOnly Property IsSaasCN As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property GetProductNameTitle As String
            Get
                Return ProductName
            End Get
        End Property

        ''' <summary>
        ''' Assigning the shared LicenseSaveLocation here means each new instance overwrites any
        ''' value set on it earlier.
        ''' </summary>
        Public Sub New()
            LicenseSaveLocation = enumLicenseLocation.locationFileForCurrentUser

            ' "online" marks the app type as not yet loaded, so the AppType getter reads the INI
            ' file on first access.
            _appType = "online"
            LastEmailErrorTime = DateTime.MinValue
            _guid = Utils.GetOSUID()
        End Sub

        Public Shared ReadOnly Property UserName As String
            Get
                Return Environment.UserName
            End Get
        End Property

        Friend Property LastEmailErrorTime As DateTime
        Friend ReadOnly Property LastEmailErrorTimeStr As String
            Get
                Dim r = String.Empty
                ' MinValue means no email error has been recorded, and an empty string is returned
                ' in that case.
                If LastEmailErrorTime <> DateTime.MinValue Then
                    r = LastEmailErrorTime.ToString("yyyy-MM-dd HH:mm")
                End If
                Return r
            End Get
        End Property

        Public Shared ReadOnly Property Language As String
            Get
                Return LangHelper.lang
            End Get
        End Property

        Public ReadOnly Property LanguageCode As String
            Get
                Dim m_Language = Language
                Return LangUtils.Languages.GetLanguageCode(m_Language)
            End Get
        End Property


        Public ReadOnly Property OSLanguage As String
            Get
                Return Utils.GetOSLanguage
            End Get
        End Property

        Friend ReadOnly Property ScreenInfo As String
            Get
                Dim screen = My.Computer.Screen.Bounds
                ' Gives text such as "1920 x 1080" for the primary screen bounds.
                Return String.Format("{0} x {1}", CObj(screen.Width), screen.Height)
            End Get
        End Property

        Friend ReadOnly Property OSInfo As String
            Get
                Dim str = System.Environment.OSVersion.ToString()
                If Utils.Is64BitOperatingSystem() Then str += " 64Bit"
                Return str
            End Get
        End Property

        Friend ReadOnly Property ThisVersion As System.Version
            Get
                Try
                    Dim infoVer = Utils.GetVer(Version)
                    Dim thisVer As System.Version
                    If Not String.IsNullOrEmpty(infoVer) Then
                        thisVer = New System.Version(infoVer)
                    Else
                        thisVer = My.Application.Info.Version
                    End If
                    Return thisVer
                Catch ex As Exception
                End Try


                Return New System.Version("1.0.0.1")
            End Get
        End Property

        Public ReadOnly Property VersionNumber As String
            Get
                ' Uses the resolved ThisVersion rather than the raw Version text, with the dots
                ' removed.
                Return Utils.GetVer(ThisVersion).Replace(".", "")
            End Get
        End Property

        Public Overloads Overrides Function ToString() As String
            ' The product name, version and language are joined by underscores.
            Return String.Format("{0}_{1}_{2}", ProductName, Version, Language)
        End Function

        Public Property AppType As String
            Get
                ' While the value is "online" it is replaced by the INI setting, with the
                ' Setup/Type key used as a fallback when Setup/AppType is empty. If both are
                ' empty, the value becomes an empty string and is not read again. Setting "online"
                ' forces a fresh read.
                If _appType = "online" Then
                    Dim iniValue = Utils.INI.GetINI("Setup", "AppType", "", Config.AppConfigFile)
                    If String.IsNullOrEmpty(iniValue) Then
                        iniValue = Utils.INI.GetINI("Setup", "Type", "", Config.AppConfigFile)
                    End If
                    _appType = iniValue
                End If
                Return _appType
            End Get
            Set(value As String)
                _appType = value
            End Set
        End Property

    End Class

End Namespace
