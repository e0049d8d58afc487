Public Class ConstCharacters

    ''' <summary>
    ''' 截断文字后追加的后缀
    ''' </summary>
    Public Const SPRIT As String = "..."

End Class
