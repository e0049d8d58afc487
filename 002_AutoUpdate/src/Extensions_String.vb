' Extension methods on String for building text: one guarantees a trailing character, one shortens
' text until it and a suffix fit a pixel width measured with a Graphics object, and one strips
' characters listed in the shared illegals array. The methods do not call one another, and only
' the stripping method reads that array.
Imports System.Drawing

Public Module Extensions_String
    ''' <summary>
    ''' Holds the forward slash and every control character from code 0 through 31, which
    ''' RemoveIllegalPath drops.
    ''' </summary>
    Private illegals As Char() = {
        "/"c,
        Chr(0), Chr(1), Chr(2), Chr(3), Chr(4), Chr(5), Chr(6), Chr(7), Chr(8), Chr(9),
        Chr(10), Chr(11), Chr(12), Chr(13), Chr(14), Chr(15), Chr(16), Chr(17), Chr(18), Chr(19),
        Chr(20), Chr(21), Chr(22), Chr(23), Chr(24), Chr(25), Chr(26), Chr(27), Chr(28), Chr(29),
        Chr(30), Chr(31)
    }

    ''' <summary>
    ''' 末尾に文字があることを保証します。
    ''' </summary>
    ''' <param name="src">対象の文字列。</param>
    ''' <param name="terminator">末尾にあることを保証する文字。</param>
    ''' <returns>末尾に文字がある文字列。</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function AppendTerminator(src As String, terminator As Char) As String
        Dim s As String = src
        ' Null or empty input comes back unchanged. Otherwise the terminator is added only if
        ' missing, so "abc" with "\"c gives "abc\" and "abc\" stays the same.
        If Not String.IsNullOrEmpty(src) AndAlso s.Chars(s.Length - 1) <> terminator Then
            s += terminator
        End If
        Return s
    End Function

    ''' <summary>
    ''' 指定したピクセル幅で文字列を切り捨てます。
    ''' </summary>
    ''' <param name="src">対象の文字列。</param>
    ''' <param name="g">使用する Graphics。</param>
    ''' <param name="font">使用する Font。</param>
    ''' <param name="width">ピクセル幅。</param>
    ''' <param name="suffix">最後に付加する文字列。</param>
    ''' <param name="dst">切り捨てた後の文字列。</param>
    ''' <returns>切り捨てる直前の文字列の大きさ。</returns>
    ''' <remarks>
    ''' width 以下に収まらなかった時、suffix を付加しても width に収まらない場合があります。
    ''' </remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function CutOff(src As String,
                           g As Graphics,
                           font As Font,
                           width As Integer,
                           suffix As String,
                           <System.Runtime.InteropServices.Out()> ByRef dst As String) As SizeF
        Dim ret As SizeF = New SizeF(0, 0)
        If Not String.IsNullOrEmpty(src) Then
            Dim s As SizeF = g.MeasureString(src, font)
            Dim result As String = src
            ' The measured width is rounded by CInt. If the text already fits, src is returned
            ' unchanged and the result size stays at zero.
            If CInt(s.Width) > width Then
                Dim size As SizeF
                Do While True
                    size = g.MeasureString(result + suffix, font)
                    ret = size
                    ' The loop drops one trailing character at a time and stops when the text plus
                    ' suffix fits or nothing is left. If nothing is left, only the suffix remains,
                    ' which can still be wider than width.
                    If size.Width <= width OrElse result = "" Then
                        Exit Do
                    End If
                    result = result.Remove(result.Length - 1)
                Loop
                result = result + suffix
            End If
            dst = result
        Else
            dst = ""
        End If
        Return ret
    End Function

    ''' <summary>
    ''' パスとして使用できない文字を除去します。
    ''' </summary>
    ''' <param name="src">対象の文字列。</param>
    ''' <returns>パスとして使用できる文字列。</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function RemoveIllegalPath(src As String) As String
        Dim result As New System.Text.StringBuilder()
        Dim s As String = src
        Dim i As Integer = 0
        ' Checks each character in order and keeps it only if it is not in illegals.
        While i < s.Length
            Dim c As Char = s.Chars(i)
            If Not illegals.Contains(c) Then
                result.Append(c)
            End If
            i += 1
        End While
        Return result.ToString()
    End Function
End Module
