Imports CommonUtility
Namespace Global.Extensions
Module EnvironmentInfo

    Public Function GetSystemVersion() As CommonUtility.SystemVersion
        Dim result As SystemVersion
        Dim majorVersion As Integer = 0, minorVersion As Integer = 0, minorVersion2 As Integer = 0, minorVersion1 As Integer = 0
        ' Starting at UnKnown means any unmatched inner case still returns a defined value.
        Dim semiVer As SystemVersion = SystemVersion.UnKnown
        Dim osInfo As OperatingSystem = System.Environment.OSVersion

        Select Case osInfo.Platform
            Case PlatformID.Win32Windows
                minorVersion1 = osInfo.Version.Minor
                ' Only the minor number is checked here; values other than 0, 10 and 90 leave
                ' UnKnown.
                Select Case minorVersion1
                    Case 0
                        semiVer = SystemVersion.Win95
                    Case 10
                        semiVer = SystemVersion.Win98
                    Case 90
                        semiVer = SystemVersion.WinMe
                End Select

            Case PlatformID.Win32NT
                majorVersion = osInfo.Version.Major
                ' Major versions other than 3, 4, 5 and 6, such as 10, match no case and leave
                ' UnKnown.
                Select Case majorVersion
                    Case 4
                        semiVer = SystemVersion.NT40
                    Case 3
                        semiVer = SystemVersion.NT351
                    Case 5
                        minorVersion = osInfo.Version.Minor
                        Select Case minorVersion
                            Case 0
                                semiVer = SystemVersion.Win2000
                            ' Any 5.x version other than 5.0 is reported as XP, so 5.1 and 5.2
                            ' both give XP.
                            Case Else
                                semiVer = SystemVersion.XP
                        End Select
                    Case 6
                        minorVersion2 = osInfo.Version.Minor
                        Select Case minorVersion2
                            Case 0
                                semiVer = SystemVersion.Vista
                            Case 1
                                semiVer = SystemVersion.Win7
                            ' Every 6.x version with a minor number above 1 is reported as Win8,
                            ' so 6.2 and 6.3 both give Win8.
                            Case Else
                                semiVer = SystemVersion.Win8
                        End Select
                End Select

            Case PlatformID.Win32S
                semiVer = SystemVersion.Win32S
            Case PlatformID.WinCE
                semiVer = SystemVersion.WinCE
            Case PlatformID.Unix
                semiVer = SystemVersion.Unix
            Case Else
                semiVer = SystemVersion.UnKnown
        End Select

        result = semiVer

        Return result
    End Function
End Module
End Namespace
