Imports System.Reflection
Imports CommonUtility.LicenseMgr
Imports CommonUtility.LicenseMgr.ActivateKeys
Imports CommonUtility.ProjectInfoManger
Imports Microsoft.Win32
Imports UpdateServer

''' <summary>
''' The licence check stays in force: these tests only show keys refused and what is stored,
''' read and cleared. The licence location is the registry, which Mono emulates; the product's
''' key is removed after each test.
''' </summary>
Public Class LicenceTests
    Implements IDisposable

    ''' <summary>
    ''' Removed in Dispose, so each test's configuration folders go with its instance.
    ''' </summary>
    Private ReadOnly folders As New ConfigFolders()

    Public Sub New()
        ' AppInfo is shared state; xUnit runs this constructor before each test, so every test
        ' starts on the registry location.
        AppInfo.Init(Companys.enumDomainsID.ixvitro, Products.AppNameEnum.VideoConverterUltimate, "en")
        AppInfo.LicenseSaveLocation = enumLicenseLocation.locationRegistry
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose restores the file location and deletes the product key, with False so a missing
        ' key raises no error.
        AppInfo.LicenseSaveLocation = enumLicenseLocation.locationFileForCurrentUser
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & AppInfo.ProductName, False)
        folders.Remove()
    End Sub

    <Fact>
    Public Sub AKeyIsRefusedAndNothingIsSavedOrMarkedRegistered()
        Dim key = "UC3V-9QTX-WRAB-7K2M-PQ4Z"

        ' The key is refused, so registering it fails and no key is written to the registry or
        ' read back.
        Dim state = RegisterMgr.CheckRegKey(key)

        Assert.False(state.Valid)
        Assert.False(RegisterMgr.LocalRegisterProduct(state, key))
        Assert.False(AppInfo.IsRegister)
        Assert.Equal("", Utils.GetRegistry(AppInfo.ProductName, "RegKey"))
        Assert.Equal("", RegisterMgr.GetKeyCode())
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("UC3V-9QTX")>
    Public Sub VerifyKeyRefusesAnEmptyKeyOrOneOfTheWrongLength(key As String)
        ' Nothing or a key too short gives an invalid state with Year left at 0.
        Dim state = New ActivateKey().VerifyKey("U"c, "C"c, key)

        Assert.False(state.Valid)
        Assert.Equal(0, state.Year)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheStoredKey()
        Utils.WriteRegistry(AppInfo.ProductName, "RegKey", "stored")
        RegisterMgr.RegCodeText = "stored"

        ' Clear empties the RegKey value that was written directly to the registry.
        RegisterMgr.Clear()

        Assert.Equal("", Utils.GetRegistry(AppInfo.ProductName, "RegKey"))
    End Sub

    <Fact>
    Public Sub WebRegisterProductRefusesAKeyLimitedToAnOlderVersion()
        ' Timelimitation 1 sets no date limit, so no web date is fetched from the fixed hosts.
        Dim limitedTo = Function(major As Integer) New KeyState With {.Versiolimitation = 0, .Timelimitation = 1, .Version1 = major, .Version2 = 0, .Version3 = 0}

        ' A key limited to major version 9 gives 0, one limited to major 1 gives -2; neither marks
        ' the copy registered.
        Assert.Equal(0, RegisterMgr.WebRegisterProduct(limitedTo(9), "UC3V-9QTX-WRAB-7K2M-PQ4Z"))
        Assert.Equal(-2, RegisterMgr.WebRegisterProduct(limitedTo(1), "UC3V-9QTX-WRAB-7K2M-PQ4Z"))
        Assert.False(AppInfo.IsRegister)
    End Sub

    <Fact>
    Public Sub CryptoLicenseDecryptsWhatItEncryptsAndNothingOnBadInput()
        ' The member named base64 encrypts and DES decrypts; Nothing and three bytes it cannot
        ' decrypt both give Nothing.
        Dim encrypted = CryptoLicense.base64("licensee@example")

        Assert.Equal("licensee@example", CryptoLicense.DES(encrypted))
        Assert.Null(CryptoLicense.DES(Nothing))
        Assert.Null(CryptoLicense.DES(Convert.ToBase64String(New Byte() {1, 2, 3})))
    End Sub

    <Fact>
    Public Sub TheLicenceBlockListIsReadFromTheServedXml()
        ' A fresh temp folder holds the XML that FolderServer serves; the block list is one
        ' comma-separated element.
        Dim served = Path.Combine(Path.GetTempPath(), "licence-block-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(served)
        File.WriteAllText(Path.Combine(served, "block.xml"),
            "<Ixvitro.example><VideoConverterUltimate><RegisterInfo>True</RegisterInfo>" &
            "<LicenseBlock>AAAA-1111,BBBB-2222</LicenseBlock></VideoConverterUltimate></Ixvitro.example>")
        Try
            Using server As New FolderServer(served)
                ' The URL and LicenseCode are shared, so the URL is pointed at the local server
                ' and the list emptied first.
                Urls.SerialNumberBlock = server.BaseUrl & "block.xml"
                AutoLicenseBlock.LicenseCode.Clear()

                ' An unregistered copy is not checked at all.
                AutoLicenseBlock.CheckLicenseBlockNew()
                Assert.Empty(AutoLicenseBlock.LicenseCode)

                ' The check that a registered copy runs on its worker thread.
                Dim checkLicense = GetType(AutoLicenseBlock).GetMethod("CheckLicense", BindingFlags.NonPublic Or BindingFlags.Static)
                ' CheckLicense returns True and splits the served list at its comma into two
                ' codes.
                Assert.True(CBool(checkLicense.Invoke(Nothing, Nothing)))
                Assert.Equal({"AAAA-1111", "BBBB-2222"}, AutoLicenseBlock.LicenseCode)
            End Using
        Finally
            Directory.Delete(served, True)
        End Try
    End Sub

End Class
