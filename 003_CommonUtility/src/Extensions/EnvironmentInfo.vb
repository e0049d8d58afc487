' Maps the running operating system, as reported by System.Environment.OSVersion, onto a
' CommonUtility.SystemVersion value. It branches first on the platform and then on the version
' numbers, and returns UnKnown for any combination it does not list.
Imports CommonUtility
Namespace Global.Extensions
Module EnvironmentInfo

    Public Function GetSystemVersion() As CommonUtility.SystemVersion
        Dim majorVersion As Integer = 0, nt5Minor As Integer = 0, nt6Minor As Integer = 0, win9xMinor As Integer = 0
        ' Starts as UnKnown, so an unmatched minor or major number in the nested Select blocks
        ' falls through without an assignment and is still returned as UnKnown.
        Dim detected As SystemVersion = SystemVersion.UnKnown
        Dim osInfo As OperatingSystem = System.Environment.OSVersion

        Select Case osInfo.Platform
            ' For this platform only the minor number is checked: minor 0 gives Win95, 10 gives
            ' Win98, 90 gives WinMe, and any other minor stays UnKnown.
            Case PlatformID.Win32Windows
                win9xMinor = osInfo.Version.Minor
                Select Case win9xMinor
                    Case 0
                        detected = SystemVersion.Win95
                    Case 10
                        detected = SystemVersion.Win98
                    Case 90
                        detected = SystemVersion.WinMe
                End Select

            Case PlatformID.Win32NT
                majorVersion = osInfo.Version.Major
                Select Case majorVersion
                    Case 4
                        detected = SystemVersion.NT40
                    Case 3
                        detected = SystemVersion.NT351
                    ' Any NT 5 minor other than 0, for example 5.1 or 5.2, is reported as XP.
                    Case 5
                        nt5Minor = osInfo.Version.Minor
                        Select Case nt5Minor
                            Case 0
                                detected = SystemVersion.Win2000
                            Case Else
                                detected = SystemVersion.XP
                        End Select
                    ' Minor 2 and above, for example 6.3, all map to Win8, while major numbers
                    ' above 6 match no case and stay UnKnown.
                    Case 6
                        nt6Minor = osInfo.Version.Minor
                        Select Case nt6Minor
                            Case 0
                                detected = SystemVersion.Vista
                            Case 1
                                detected = SystemVersion.Win7
                            Case Else
                                detected = SystemVersion.Win8
                        End Select
                End Select

            Case PlatformID.Win32S
                detected = SystemVersion.Win32S
            Case PlatformID.WinCE
                detected = SystemVersion.WinCE
            Case PlatformID.Unix
                detected = SystemVersion.Unix
            Case Else
                detected = SystemVersion.UnKnown
        End Select

        Return detected
    End Function
End Module
End Namespace
