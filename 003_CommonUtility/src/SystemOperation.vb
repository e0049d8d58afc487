' Wraps Windows system operations: it detects the OS through WMI and the version number, and runs
' session and power actions through Win32 calls. LogOff, Reboot and TryShutdown each open the
' process token, enable the shutdown privilege and then call ExitWindowsEx with a different flag.
' Shutdown falls back to the shutdown command-line tool when that call returns False. Sleep, Lock
' and RestoreIconsAndTray are thin wrappers that swallow exceptions, so callers get no error
' signal from them.
Imports System.Management
Imports System.Runtime.InteropServices

Imports NativeInterop.NativeMethods

Public Module SystemOperation
    Public Function Is64BitSystem() As Boolean
        Try
            Dim architecture As String = String.Empty
            ' Queries the cimv2 namespace on the local machine. The loop returns True at the first
            ' operating-system instance whose OSArchitecture text is exactly "64-bit" and
            ' otherwise falls through to False.
            For Each managementBaseObject As ManagementBaseObject In New ManagementObjectSearcher(New ManagementScope("\\" + Environment.MachineName + "\root\cimv2", New ConnectionOptions()), New ObjectQuery("SELECT OSArchitecture FROM Win32_OperatingSystem")).[Get]()
                If managementBaseObject.Item("OSArchitecture").ToString() = "64-bit" Then
                    Return True
                End If
            Next
        Catch
        End Try
        ' Reached when no instance matched or when the query or property read threw, so a WMI
        ' failure is reported as not 64-bit.
        Return False
    End Function

    Public Function IsXPorOlder() As Boolean
        ' Vista is version 6.0, so XP (5.1) gives True and Windows 7 (6.1) gives False.
        Return Environment.OSVersion.Version.Major < 6
    End Function

    ''' <summary>
    ''' Sequential layout with Pack 1 lays the fields out as a TOKEN_PRIVILEGES block holding one
    ''' LUID and attributes pair, which is what AdjustTokenPrivileges reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure TokPriv1Luid
        ''' <summary>
        ''' Number of privilege entries that follow; it must be 1 because the structure holds only
        ''' one.
        ''' </summary>
        Public Count As Integer
        ''' <summary>
        ''' The 64-bit privilege identifier that LookupPrivilegeValue writes through ByRef.
        ''' </summary>
        Public Luid As Long
        Public Attr As Integer
    End Structure

    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function ExitWindowsEx(uFlags As Integer, dwReason As Integer) As Boolean
    End Function
    Private Declare Auto Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
    <DllImport("kernel32.dll", ExactSpelling:=True)> _
    Private Function GetCurrentProcess() As IntPtr
    End Function
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Private Function LookupPrivilegeValue(lpSystemName As String, lpName As String, ByRef lpLuid As Long) As Boolean
    End Function
    <DllImport("advapi32.dll", ExactSpelling:=True, CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function AdjustTokenPrivileges(TokenHandle As IntPtr, DisableAllPrivileges As Boolean, ByRef NewState As TokPriv1Luid, BufferLength As Int32, PreviousState As IntPtr, ReturnLength As IntPtr) As Boolean
    End Function
    <DllImport("PowrProf.dll", CharSet:=CharSet.Auto, ExactSpelling:=True)>
    Public Function SetSuspendState(hiberate As Boolean, forceCritical As Boolean, disableWakeEvent As Boolean) As Boolean
    End Function
    <DllImport("user32")>
    Public Sub LockWorkStation()
    End Sub


    Public Function LogOff() As Boolean
        Dim tokenPrivileges As TokPriv1Luid = New TokPriv1Luid()
        Dim processHandle As IntPtr = GetCurrentProcess()
        Dim tokenHandle As IntPtr = IntPtr.Zero
        ' The token is opened, the privilege is looked up and then enabled, in that order, because
        ' each step uses the previous step's output.
        OpenProcessToken(processHandle, 40, tokenHandle)
        tokenPrivileges.Count = 1
        tokenPrivileges.Luid = 0
        ' Attribute value 2 asks AdjustTokenPrivileges to enable the privilege rather than remove
        ' or disable it.
        tokenPrivileges.Attr = 2
        LookupPrivilegeValue(Nothing, "SeShutdownPrivilege", tokenPrivileges.Luid)
        ' A zero buffer length and null pointers mean the previous privilege state is not
        ' returned.
        AdjustTokenPrivileges(tokenHandle, False, tokenPrivileges, 0, IntPtr.Zero, IntPtr.Zero)
        ' Flag 0 asks ExitWindowsEx for a log-off, and its success value is returned as is.
        Return ExitWindowsEx(0, 0)
    End Function

    Public Function Reboot() As Boolean
        Dim tokenPrivileges As TokPriv1Luid = New TokPriv1Luid()
        Dim processHandle As IntPtr = GetCurrentProcess()
        Dim tokenHandle As IntPtr = IntPtr.Zero
        OpenProcessToken(processHandle, 40, tokenHandle)
        tokenPrivileges.Count = 1
        tokenPrivileges.Luid = 0
        tokenPrivileges.Attr = 2
        LookupPrivilegeValue(Nothing, "SeShutdownPrivilege", tokenPrivileges.Luid)
        AdjustTokenPrivileges(tokenHandle, False, tokenPrivileges, 0, IntPtr.Zero, IntPtr.Zero)
        ' Flag 2 requests a reboot after the same privilege steps as LogOff.
        Return ExitWindowsEx(2, 0)
    End Function

    Private Function TryShutdown() As Boolean
        Dim tokenPrivileges As TokPriv1Luid = New TokPriv1Luid()
        Dim processHandle As IntPtr = GetCurrentProcess()
        Dim tokenHandle As IntPtr = IntPtr.Zero
        OpenProcessToken(processHandle, 40, tokenHandle)
        tokenPrivileges.Count = 1
        tokenPrivileges.Luid = 0
        tokenPrivileges.Attr = 2
        LookupPrivilegeValue(Nothing, "SeShutdownPrivilege", tokenPrivileges.Luid)
        AdjustTokenPrivileges(tokenHandle, False, tokenPrivileges, 0, IntPtr.Zero, IntPtr.Zero)
        ' Flag 1 requests a shutdown; a False result lets Shutdown try the command line instead.
        Return ExitWindowsEx(1, 0)
    End Function

    Public Sub Shutdown()
        Try
            ' Exceptions from either path are caught and dropped, so Shutdown never reports
            ' failure.
            Dim failed = Not TryShutdown()
            If failed Then
                ShutdownByCommand()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShutdownByCommand()
        Dim shutdownProcess = New Process()
        With shutdownProcess.StartInfo
            .FileName = "cmd.exe"
            ' /s shuts down and /t 0 sets a zero-second delay; cmd /C exits after the command
            ' runs.
            .Arguments = "/C shutdown.exe /s /t 0"
            .CreateNoWindow = True
            .WindowStyle = ProcessWindowStyle.Hidden
        End With
        shutdownProcess.Start()
        ' Blocks the calling thread until cmd exits.
        shutdownProcess.WaitForExit()
    End Sub

    Public Sub Sleep()
        Try
            ' hibernate False asks for sleep rather than hibernation, and the last True disables
            ' wake events; the return value is ignored.
            SetSuspendState(False, True, True)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Lock()
        Try
            LockWorkStation()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub RestoreIconsAndTray()
        Try
            ' First looks for the desktop icon list view along the Progman, SHELLDLL_DefView,
            ' SysListView32 chain; any missing link leaves the handle at zero.
            Dim desktopHandle As IntPtr = User32.FindWindow("Progman", "Program Manager")
            If desktopHandle <> IntPtr.Zero Then
                desktopHandle = User32.FindWindowEx(desktopHandle, IntPtr.Zero, "SHELLDLL_DefView", Nothing)
                If desktopHandle <> IntPtr.Zero Then
                    desktopHandle = User32.FindWindowEx(desktopHandle, IntPtr.Zero, "SysListView32", Nothing)
                End If
            End If
            Dim parentHandle As IntPtr = IntPtr.Zero
            ' Fallback that walks each top-level Shell_TrayWnd window in turn, passing the
            ' previous one as the start point, until one holds a DefView with a list view or none
            ' remain.
            Do While desktopHandle = IntPtr.Zero
                parentHandle = User32.FindWindowEx(IntPtr.Zero, parentHandle, "Shell_TrayWnd", Nothing)
                If parentHandle = IntPtr.Zero Then
                    Exit Do
                End If
                desktopHandle = User32.FindWindowEx(parentHandle, IntPtr.Zero, "SHELLDLL_DefView", Nothing)
                If desktopHandle <> IntPtr.Zero Then
                    desktopHandle = User32.FindWindowEx(desktopHandle, IntPtr.Zero, "SysListView32", Nothing)
                End If
            Loop
            If desktopHandle <> IntPtr.Zero Then
                ' Restore shows the found window again at its earlier size and position.
                User32.ShowWindow(desktopHandle, ShowWindowCommand.Restore)
            End If
        Catch
        End Try

        Try
            ' A separate Try lets the first WorkerW window be restored even if the icon search
            ' threw.
            Dim workerHandle As IntPtr = User32.FindWindow("WorkerW", Nothing)
            If workerHandle <> IntPtr.Zero Then
                User32.ShowWindow(workerHandle, ShowWindowCommand.Restore)
            End If
        Catch
        End Try
    End Sub
End Module
