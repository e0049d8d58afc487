''' <summary>
''' Hands a URL to Process.Start so its default handler opens it.
''' </summary>
Public Class FileManager

    ''' <summary>
    ''' 用默认浏览器打开网址
    ''' </summary>
    Public Shared Sub OpenWebUrl(ByVal url As String)
        Process.Start(url)
    End Sub

End Class
