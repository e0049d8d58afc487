' Lists operating-system identifiers as an enum, with UnKnown as the zero default.
Imports System
Imports System.Management

#Region "SystemVersion"
Public Enum SystemVersion

    UnKnown
    Win32S
    Win95
    Win98
    WinMe
    NT351
    NT40
    Win2000
    WinCE
    Unix
    Xbox
    MacOSX
    XP
    Vista
    Win7
    Win8
End Enum
#End Region
