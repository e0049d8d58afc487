Namespace Tools

    Public Class HTML

        ''' <summary>
        ''' HTML 编码
        ''' </summary>
        Public Shared Function EncodeHTML(ByVal text As String) As String
            ' Turns & into &amp; and < into &lt;, so the text can sit inside markup.
            Return System.Web.HttpUtility.HtmlEncode(text)
        End Function

    End Class

End Namespace
