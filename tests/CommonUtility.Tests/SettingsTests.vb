Imports CommonUtility.ProjectInfoManger
Imports Microsoft.Win32

''' <summary>
''' Folders and registry settings. Mono emulates the registry under HKCU; each key a test had to
''' create is deleted after it.
''' </summary>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh name for each instance, and xUnit makes a new instance for every test, so registry
    ''' keys never collide between tests or runs.
    ''' </summary>
    Private ReadOnly appName As String = "CommonUtilityTests-" & Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' The program's own key is always queued for deletion; Ensure appends any other top key it had
    ''' to create.
    ''' </summary>
    Private ReadOnly created As New List(Of String) From {"Software\" & appName}
    ''' <summary>
    ''' Constructed here, before any test touches Config, so it records which folders were missing
    ''' beforehand.
    ''' </summary>
    Private ReadOnly folders As New ConfigFolders()

    Public Sub Dispose() Implements IDisposable.Dispose
        folders.Remove()
        ' False lets keys that a test never created be skipped without an error.
        For Each key In created
            Registry.CurrentUser.DeleteSubKeyTree(key, False)
        Next
    End Sub

    ''' <summary>Creates path under HKCU, noting the topmost key that was missing for clean-up.</summary>
    Private Function Ensure(path As String) As String
        Dim parts = path.Split("\"c)
        ' Prefixes are tried from the top: for A\B\C it tries A, then A\B, then A\B\C. The first
        ' missing one is recorded and the loop stops, because deleting that key's tree later
        ' removes everything below it and leaves keys that were already there alone.
        For i = 1 To parts.Length
            Dim upTo = String.Join("\", parts.Take(i))
            If Registry.CurrentUser.OpenSubKey(upTo) Is Nothing Then
                created.Add(upTo)
                Exit For
            End If
        Next
        ' CreateSubKey makes every missing level in one call; Close releases the handle it
        ' returns.
        Registry.CurrentUser.CreateSubKey(path).Close()
        Return path
    End Function

    <Fact>
    Public Sub SettingsFoldersAndRegistryValuesRoundTrip()
        ' Init selects Vendor One and Video Converter Ultimate, and the expected folder paths
        ' below are built from those names.
        AppInfo.Init(Companys.enumDomainsID.ixvitro, Products.AppNameEnum.VideoConverterUltimate, "en")

        Dim appData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Vendor One", "Video Converter Ultimate")
        Assert.Equal(appData, Config.UserAppDataPath)
        ' The log folder is expected to exist as soon as the property has been read.
        Assert.True(Directory.Exists(Config.UserAppLogDir))
        ' TempDir ends with a directory separator, unlike the other paths.
        Assert.Equal(Path.Combine(Path.GetTempPath(), "CommanderUtilities") & Path.DirectorySeparatorChar, Config.TempDir)
        Assert.True(Directory.Exists(Config.GetTempDir("jobs")))
        Assert.EndsWith("\Config.ini", Config.AppConfigFile)

        ' The default is returned while the value is absent; after WriteRegistry the stored value
        ' wins.
        Assert.Equal("light", Utils.GetRegistry(appName, "Theme", "light"))
        Utils.WriteRegistry(appName, "Theme", "dark")
        Assert.Equal("dark", Utils.GetRegistry(appName, "Theme", "light"))
    End Sub

    <Fact>
    Public Sub ProgramFilesDirIsTheProgramFilesFolder()
        ' On a 64-bit system ProgramFilesDir is expected to be the x86 Program Files folder.
        Dim folder = If(Utils.Is64BitOperatingSystem(), Environment.SpecialFolder.ProgramFilesX86, Environment.SpecialFolder.ProgramFiles)

        Assert.Equal(Environment.GetFolderPath(folder), Config.ProgramFilesDir)
    End Sub

    <Fact>
    Public Sub RegistryKeysSetsOnlyExistingKeysAndDeletesAKeyWithSubkeysOnlyAsATree()
        Dim keys As New RegistryKeys("HKEY_CURRENT_USER")
        Dim child = "Software\" & appName & "\Child"

        ' SetRegVal does not create a missing key: it returns False, and GetRegVal then falls back
        ' to the default.
        Assert.False(keys.SetRegVal(child, "v", "1"))
        Assert.Equal("def", keys.GetRegVal(child, "v", "def"))
        ' Creating Child\Leaf also creates Child, which SetRegVal can then write to.
        Assert.NotNull(keys.CreateRegKey(child & "\Leaf"))
        Assert.True(keys.SetRegVal(child, "v", "1"))
        Assert.Equal("1", keys.GetRegVal(child, "v", "def"))
        Assert.True(keys.DelRegKeyVal(child, "v"))
        ' Deleting a value that is already gone returns False.
        Assert.False(keys.DelRegKeyVal(child, "v"))
        ' Child still has the subkey Leaf, so a plain delete is refused and only the tree delete
        ' succeeds.
        Assert.False(keys.DelRegSubKey(child))
        Assert.True(keys.DelRegSubKeyTree(child))
    End Sub

    <Fact>
    Public Sub RegistryValueHelpersIgnoreANullKeyOrABlankName()
        Using key = Registry.CurrentUser.CreateSubKey("Software\" & appName)
            ' A Nothing key and an empty name are ignored without throwing, so "v" ends up as the
            ' key's only value.
            Utils.SetRegistryValue(Nothing, "v", 1)
            Utils.SetRegistryValue(key, "", 1)
            Utils.SetRegistryValue(key, "v", 7)

            ' The integer 7 reads back as the string "7".
            Assert.Equal("7", Utils.GetRegistryValue(key, "v"))
            Assert.Equal("", Utils.GetRegistryValue(key, " "))
            Assert.Equal("", Utils.GetRegistryValue(Nothing, "v"))
            Assert.Equal({"v"}, key.GetValueNames())
        End Using
    End Sub

    <Fact>
    Public Sub SetAutoRunAddsAndRemovesThisProgramsRunEntry()
        ' Ensure creates the Run key where the emulated registry lacks it and queues any part it
        ' created for deletion.
        Dim run = Ensure("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")

        Assert.True(AutoRunProcessor.SetAutoRun(True, appName))
        Assert.True(AutoRunProcessor.IsAutoRun())
        ' The entry is stored under the given name, and its value is this program's executable
        ' path.
        Assert.Equal(Application.ExecutablePath, Registry.CurrentUser.OpenSubKey(run).GetValue(appName))
        Assert.True(AutoRunProcessor.SetAutoRun(False, appName))
        Assert.False(AutoRunProcessor.IsAutoRun())
        ' A second removal finds nothing to remove and returns False.
        Assert.False(AutoRunProcessor.SetAutoRun(False, appName))
    End Sub

    <Fact>
    Public Sub TheProxyCountsAsOnOnlyWithAServerAndResetTurnsItOff()
        ' True opens the key writable so the test can set proxy values.
        Using settings = Registry.CurrentUser.OpenSubKey(Ensure("Software\Microsoft\Windows\CurrentVersion\Internet Settings"), True)
            settings.SetValue("ProxyServer", "127.0.0.1:8080")
            settings.SetValue("ProxyEnable", 1)
            Assert.True(Utils.IsInternetExplorerProxyEnabled())

            Utils.ResetInternetExplorerProxySettings()

            Assert.False(Utils.IsInternetExplorerProxyEnabled())
            ' Reset turns the proxy off and also blanks ProxyServer to "".
            Assert.Equal("", settings.GetValue("ProxyServer"))
        End Using
    End Sub

    <Fact>
    Public Sub ActiveScriptingIsAllowedForThisProgramUnderBothFeatureKeys()
        ' Both the native and the Wow6432Node feature keys are prepared, because the helper writes
        ' to both of them.
        Dim keys = {Ensure("SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_UNSAFE_SCRIPTING"),
                    Ensure("SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_UNSAFE_SCRIPTING")}

        Utils.EnableInternetExplorerActiveScripting()

        For Each key In keys
            ' Each key gets the value 0 under the executable's file name.
            Assert.Equal(0, Registry.CurrentUser.OpenSubKey(key).GetValue(Path.GetFileName(Application.ExecutablePath)))
        Next
    End Sub

End Class
