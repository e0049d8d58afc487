Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Windows API declarations used by the updater (shell32, kernel32: Windows only).
''' </summary>
Public Class WinApi

    ''' <summary>
    ''' Auto lets the runtime pick the Unicode or ANSI entry point; a result of 32 or less is an
    ''' error code, anything above means the shell accepted the request.
    ''' </summary>
    Public Declare Auto Function ShellExecute Lib "shell32.dll" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr

    ''' <summary>
    ''' The ANSI form takes plain string buffers, whose sizes the caller passes in the matching size
    ''' arguments.
    ''' </summary>
    Public Declare Ansi Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Long, ByVal lpMaximumComponentLength As Integer, ByVal lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer

    ''' <summary>
    ''' Each StringBuilder needs at least the capacity given in its size argument; the result is
    ''' True on success.
    ''' </summary>
    <DllImport("kernel32.dll")>
    Public Shared Function GetVolumeInformation(ByVal RootPathName As String, ByVal VolumeNameBuffer As StringBuilder, ByVal VolumeNameSize As Integer, ByRef VolumeSerialNumber As Integer, ByRef MaximumComponentLength As Integer, ByRef FileSystemFlags As Integer, ByVal FileSystemNameBuffer As StringBuilder, ByVal nFileSystemNameSize As Integer) As Boolean
    End Function

End Class
