Public Class HandleInfo
    ''' <summary>
    ''' 获取或设置窗体控件的 <see cref="Handle"/> 的类名。
    ''' </summary>
    ''' <value>窗体类名。</value>
    ''' <returns>窗体类名。</returns>
    Public Property ClassName As String

    ''' <summary>
    ''' 获取或设置窗体控件的 Handle。
    ''' </summary>
    ''' <value>窗体Handle。</value>
    ''' <returns>窗体Handle。</returns>
    Public Property Handle As IntPtr

    ''' <summary>
    ''' Starts with a zero handle and an empty class name, so a new instance never holds
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Handle = IntPtr.Zero
        ClassName = String.Empty
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("0x{0:X}#{1}", Handle.ToInt64(), ClassName)
    End Function

End Class
