''' <summary>
''' 用来包裹Win32窗体的接口
''' </summary>
Public Class IWin32WindowWrapper
    Implements IWin32Window

    Private m_handle As IntPtr

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return m_handle
        End Get
    End Property

    ''' <summary>
    ''' Stores the handle exactly as given, without validating it or taking ownership of the window.
    ''' </summary>
    Public Sub New(ByVal handle As System.IntPtr)
        Me.m_handle = handle
    End Sub
End Class
