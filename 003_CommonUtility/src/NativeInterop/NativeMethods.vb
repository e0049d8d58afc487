Imports CommonUtility
Imports System.Runtime.InteropServices

Namespace Global.NativeInterop
''' <summary>
''' Groups Win32 user32 and gdi32 declarations for use inside this assembly only.
''' </summary>
Friend Class NativeMethods

    ''' <summary>
    ''' Sequential layout mirrors the native COPYDATASTRUCT passed with WM_COPYDATA, so field order
    ''' and types must not change.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    ''' <summary>
    ''' Callback for EnumWindows, called once per top-level window. Returning False stops the
    ''' enumeration early.
    ''' </summary>
    Public Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lparam As IntPtr) As Boolean

    ''' <summary>
    ''' SuppressUnmanagedCodeSecurity skips the runtime's security stack walk on each call.
    ''' </summary>
    <DllImport("user32.dll")> _
    <System.Security.SuppressUnmanagedCodeSecurity> _
    Public Shared Function EnumWindows(ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' ExactSpelling with the A suffix binds directly to the ANSI export without name probing.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function FindWindowA(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function FindWindowExA(ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClassName As String, ByVal lpszWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' The StringBuilder's capacity must be at least nMaxCount. Returns the number of characters
    ''' copied, or 0 on failure.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    ''' <summary>
    ''' Every DC obtained here must be released with ReleaseDC using the same hWnd.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("gdi32.dll", SetLastError:=True)> _
    Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' The native character count is marshaled to Boolean, so an empty title and a failure both
    ''' come back as False.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi)> _
    Public Shared Function GetWindowText(ByVal hWnd As IntPtr, <Out> ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Excludes the terminating null, so size a buffer for GetWindowText at this value plus one.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetWindowTextLength(ByVal hWnd As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Returns the thread id; the owning process id comes back through lpdwProcessId.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Public Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

    ''' <summary>
    ''' Queues the message and returns without waiting; a nonzero result means it was posted.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PostMessageA(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr

    End Function

    <DllImport("user32.dll")> _
    Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Blocks until the target window processes the message; lParam is marshaled as a pointer to
    ''' the string.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    End Function

    ''' <summary>
    ''' Affects only windows created after the call, so it must run before any UI is shown.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Public Shared Function SetProcessDPIAware() As Boolean
    End Function

    Public Enum ShowWindowCommand
        ''' <summary>
        ''' Matches the Win32 SW_RESTORE value.
        ''' </summary>
        Restore = 9
    End Enum

    Public Class User32

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function FindWindowEx(ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As ShowWindowCommand) As Boolean
        End Function

        ''' <summary>
        ''' WM_HOTKEY messages carrying id are posted to hWnd; UnregisterHotKey must receive the
        ''' same hWnd and id.
        ''' </summary>
        <DllImport("user32.dll", SetLastError:=True)> _
        Public Shared Function RegisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As UInteger, ByVal vk As UInteger) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)> _
        Public Shared Function UnregisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer) As Boolean
        End Function

    End Class

End Class
End Namespace
