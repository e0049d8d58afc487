Imports CommonUtility.keyboard

''' <summary>
''' Hotkey registration and WMI are Windows calls: these tests cover the parsing and message
''' handling around them, and the computer name that needs neither.
''' </summary>
Public Class SystemTests

    ''' <summary>
    ''' The Windows WM_HOTKEY message number.
    ''' </summary>
    Private Const WM_HOTKEY As Integer = &H312

    <Fact>
    Public Sub ComputerInfoNamesTheMachine()
        Assert.Equal(Environment.MachineName, ComputerInfo.Instance().ComputerName)
    End Sub

    <Fact>
    Public Sub TheMACAddressAndBIOSSerialAreEmptyWhereWMIFails()
        ' Where WMI fails, both values are expected to be "" rather than an exception.
        Assert.Equal("", LicenseMgr.OperatingRegister.GetMACAddress())
        Assert.Equal("", LicenseMgr.OperatingRegister.GetBIOS())
    End Sub

    <Fact>
    Public Sub HotkeyStringsSplitIntoModifiersAndTheKeyAfterTheLastPlus()
        ' Modifier names are matched without regard to case, and "windows" maps to LWin.
        Assert.Equal(Keys.Control Or Keys.Alt, HotkeyHelper.GetHotkeyModifiersFromString("Control+Alt+F5"))
        Assert.Equal(Keys.LWin Or Keys.Shift, HotkeyHelper.GetHotkeyModifiersFromString("windows+SHIFT+A"))
        Assert.Equal(Keys.F5, HotkeyHelper.GetHotkeyFromString("Control+Alt+F5"))
        ' HotkeyHelper does not accept the lower-case "f5" and gives None, while HotkeyProcessor
        ' accepts a space before the key.
        Assert.Equal(Keys.None, HotkeyHelper.GetHotkeyFromString("Control+f5"))
        Assert.Equal(Keys.A, HotkeyProcessor.GetKeyFromString("ctrl+shift+ A"))
        ' With nothing after the last plus there is no key, so the result is None.
        Assert.Equal(Keys.None, HotkeyProcessor.GetKeyFromString("+"))
    End Sub

    <Fact>
    Public Sub AKeyThatDoesNotParseIsReportedAsFailedWithoutReachingWindows()
        ' The "stale" entry is expected to be replaced rather than appended to, since only
        ' "Control+Bogus" remains afterwards.
        Dim failed As New List(Of String) From {"stale"}
        Dim bogus As New HotkeyInfo("bogus", "Bogus", "Control+Bogus", Sub()
                                                                          End Sub)
        ' A hotkey of "None" is skipped and is not reported as failed.
        Dim skipped As New HotkeyInfo("none", "None", "None", Nothing)

        ' IntPtr.Zero is enough here, because the bogus key fails to parse before any window
        ' handle is needed.
        Assert.False(HotkeyHelper.RegisterHotkeys(IntPtr.Zero, New List(Of HotkeyInfo) From {skipped, bogus}))
        Assert.Equal("Control+Bogus", HotkeyHelper.GetFailedKeyNames())
        Assert.False(HotkeyProcessor.RegisterHotkeys(IntPtr.Zero, New List(Of HotkeyInfo) From {bogus}, failed))
        Assert.Equal({"Control+Bogus"}, failed)
        Assert.False(bogus.RegisteredOK)
        ' Both helpers keep static registrations, so they are cleared for later tests.
        HotkeyHelper.UnRegisterHotkeys()
        HotkeyProcessor.UnRegisterHotkeys()
    End Sub

    <Fact>
    Public Sub OnlyHotkeyMessagesAreHandled()
        ' 99 is an id that no registered hotkey uses, yet any WM_HOTKEY message still counts as
        ' handled.
        Dim hotkey = Message.Create(IntPtr.Zero, WM_HOTKEY, New IntPtr(99), IntPtr.Zero)
        Dim other = Message.Create(IntPtr.Zero, WM_HOTKEY + 1, New IntPtr(99), IntPtr.Zero)

        Assert.True(HotkeyHelper.HandleMessages(hotkey))
        Assert.False(HotkeyHelper.HandleMessages(other))
        Assert.True(HotkeyProcessor.HandleMessages(hotkey))
        Assert.False(HotkeyProcessor.HandleMessages(other))
    End Sub

End Class
