''' <summary>
''' Formats a byte count by dividing it by 1024³, 1024² or 1024, depending on which threshold it
''' reaches, then appends a unit text. Counts below 1024 are still divided by 1024, so 512 bytes
''' gives 0.5 of the smallest unit.
''' </summary>
Public Class StringHelper
    ''' <summary>
    ''' 文字列としてファイルサイズを返します。
    ''' </summary>
    ''' <param name="bytes">ファイルサイズ。</param>
    ''' <returns>文字列にしたファイルサイズ。</returns>
    Public Shared Function GetFileSize(bytes As Long) As String
        Dim size As Single
        Dim unit As String = ""

        If bytes >= CLng(1024 * 1024 * 1024) Then
            size = CSng(bytes) / (1024 * 1024 * 1024)
            unit = Misc.GetText(&H398)
        ElseIf bytes >= CLng(1024 * 1024) Then
            size = CSng(bytes) / (1024 * 1024)
            unit = Misc.GetText(&H3A8)
        Else
            size = CSng(bytes) / 1024
            unit = Misc.GetText(&H3A0)
        End If
        Return size.ToString(Misc.GetText(&H3B0)) + unit
    End Function
End Class
