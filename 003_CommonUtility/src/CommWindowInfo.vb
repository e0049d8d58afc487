' Wraps a Win32 window handle together with an icon, exposing the window's screen rectangle
' through GetWindowRect and an IWin32Window wrapper for use as an owner. Setting Handle rebuilds
' the cached wrapper, so Win32Window stays Nothing until a handle is assigned. ToString reads
' Handle, Rectangle, Win32Window and Icon to build a multi-line description from resource format
' strings.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' 窗体基本信息，包括左上角的图标，应用程序关联的Win32句柄，窗体位置。
''' 可以将此类看作是一个Win32窗体信息的包装类，将其主要的信息进行提取。
''' 方便用户做统一管理
''' </summary>
Public Class CommWindowInfo

    ''' <summary>
    ''' 窗体的Win32句柄
    ''' </summary>
    Public Property Handle As IntPtr
        Get
            Return handle_
        End Get
        Set(value As IntPtr)
            handle_ = value
            ' Rebuilt on each assignment so the wrapper always carries the current handle.
            win32_window_ = New IWin32WindowWrapper(handle_)
        End Set
    End Property
    Private handle_ As IntPtr

    ''' <summary>
    ''' 窗体左上角的图标
    ''' </summary>
    Public Property Icon As System.Drawing.Icon

    ''' <summary>
    ''' 窗体的Rectangle，从Win32接口中查找窗体的矩形
    ''' </summary>
    Public ReadOnly Property Rectangle As System.Drawing.Rectangle
        Get
            Dim rct As RECT = New RECT()
            GetWindowRect(Me.Handle, rct)
            ' Win32 gives edges, so the size is derived: left 100, right 400, top 50, bottom 250
            ' gives width 300 and height 200. The Boolean result of GetWindowRect is ignored, so
            ' if the call fails the zeroed structure yields an empty rectangle at 0,0.
            Return New System.Drawing.Rectangle(rct.left, rct.top, rct.right - rct.left, rct.bottom - rct.top)
        End Get
    End Property

    ''' <summary>
    ''' Interop调用Win API
    ''' </summary>
    ''' <param name="hWnd">碎片窗体的Win32窗体句柄</param>
    ''' <param name="lpRect">要获取的矩形区域</param>
    ''' <returns></returns>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    End Function

    ''' <summary>
    ''' Inerop调用，用于获取Win32窗体的矩形区域
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure RECT
        ''' <summary>
        ''' Field order must match the Win32 RECT layout, because Sequential layout marshals fields
        ''' in declaration order.
        ''' </summary>
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>
    ''' 封装了Win32窗体句柄的接口，用于MessageBox的嵌套调用
    ''' </summary>
    Public ReadOnly Property Win32Window As IWin32WindowWrapper
        Get
            Return win32_window_
        End Get
    End Property
    Private win32_window_ As IWin32WindowWrapper

    ''' <summary>
    ''' 建议使用含有IWin32WindowWrapper的构造函数，因为Win32窗体的接口在创建以后可以缓存，
    ''' 在不改变句柄的情况下无需重复创建
    ''' </summary>
    Public Sub New()
        ' Starts with the default small system icon and no handle. Handle must be set before
        ' Rectangle or Win32Window give meaningful values.
        Icon = SystemHelper.GetDefaultSystemSmallIcon()
        handle_ = IntPtr.Zero
        win32_window_ = Nothing
    End Sub

    ''' <summary>
    ''' 输出简单的窗体信息，主要包含句柄，矩形大小和图标大小
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        Dim sb As StringBuilder = New StringBuilder()

        sb.AppendLine(String.Format(ProjectLanguageResource.Common_CommWindowInfo_Handle, Handle))

        Dim rc As System.Drawing.Rectangle = Me.Rectangle

        sb.AppendLine(String.Format(ProjectAssertResource.Common_CommWindowInfo_Rectangle, rc.ToString()))
        sb.AppendLine(String.Format(ProjectAssertResource.Common_CommWindowInfo_Win32Wrapper, Win32Window))

        Dim iconSz As Size = Me.Icon.Size
        sb.AppendLine(String.Format(ProjectAssertResource.Common_CommWindowInfo_IconSize, iconSz.ToString()))
        Return sb.ToString()
    End Function
End Class
