Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' String操作ヘルパモジュール
''' </summary>
''' <remarks></remarks>
Public Module StringHelper

    ''' <summary>
    ''' Built once when the module loads, then shared by every RemoveIllegalPath call.
    ''' </summary>
    Private invalidFileNameChars As Char() = Path.GetInvalidFileNameChars()

#Region " AppendTerminator(文字列に終端文字を付加) "
    Public Function AppendTerminator(ByVal src As String, ByVal terminator As Char) As String
        Dim dst As String
        dst = src
        ' Null or empty input comes back unchanged, with no terminator. The terminator is added
        ' only if it is not already last, so a second call changes nothing.
        If (Not String.IsNullOrEmpty(src)) AndAlso (dst(dst.Length - 1) <> terminator) Then
            dst &= terminator
        End If
        Return dst
    End Function
#End Region

#Region " CutOff(文字列切り詰め) "
    ''' <summary>
    ''' 指定の幅より長い場合に文字列を切り詰める
    ''' </summary>
    ''' <param name="src">元文字列</param>
    ''' <param name="g">Graphicsオブジェクト</param>
    ''' <param name="font">文字列をレンダリングするフォント</param>
    ''' <param name="width">許容幅</param>
    ''' <param name="suffix">切り詰められた際に付加する末尾文字列</param>
    ''' <param name="dst">切り詰められた文字列</param>
    ''' <returns>描画サイズ</returns>
    ''' <remarks></remarks>
    Public Function CutOff(ByVal src As String, ByVal g As Drawing.Graphics, ByVal font As Drawing.Font, ByVal width As Integer, ByVal suffix As String, <Out()> ByRef dst As String) As SizeF
        ' The returned size stays zero both for empty input and for text that already fits. It is
        ' non-zero only after shortening.
        Dim result As SizeF = New SizeF(0, 0)
        If String.IsNullOrEmpty(src) Then
            dst = ""
            Return result
        End If

        Dim srcSize As SizeF = g.MeasureString(src, font)
        dst = src
        ' CInt rounds the measured width, so with width 100 a measured 100.4 counts as fitting.
        If CInt(srcSize.Width) > width Then
            While True
                ' The suffix is measured with the text, so the final string, suffix included, is
                ' no wider than width. Each pass drops one character from the end. If the suffix
                ' alone is wider than width, dst becomes just the suffix.
                result = g.MeasureString(dst & suffix, font)
                If result.Width <= width OrElse dst = "" Then
                    dst &= suffix
                    Exit While
                End If

                ' 文字列の長さを縮める
                dst = dst.Remove(dst.Length - 1)
            End While
        End If
        Return result
    End Function
#End Region

#Region " RemoveIllegalPath(不正なパスを除去) "
    ''' <summary>
    ''' パス名に使用できない文字を除去
    ''' </summary>
    ''' <param name="src">対象ファイルパス</param>
    ''' <returns>除去実施後ファイルパス</returns>
    ''' <remarks></remarks>
    Public Function RemoveIllegalPath(ByVal src As String) As String
        Dim dst As New StringBuilder()
        Dim srcString As String = src
        Dim idx As Integer
        Dim isValid As Boolean
        Dim c As Char
        idx = 0
        While idx < srcString.Length
            c = srcString(idx)
            ' Invalid characters are dropped, not replaced, so "a:b.txt" becomes "ab.txt".
            isValid = Not invalidFileNameChars.Contains(c)
            If (isValid = True) Then
                dst.Append(c)
            End If
            idx += 1
        End While
        Return dst.ToString

    End Function
#End Region

#Region " StringToUpperOne(首文字を大文字にする) "

    ''' <summary>
    ''' 文字列の首文字を大文字にする
    ''' </summary>
    ''' <param name="str">変換される文字列</param>
    ''' <returns>変換された文字列</returns>
    ''' <remarks></remarks>
    Public Function StringToUpperOne(ByVal str As String)

        ' Only the first character is uppercased. Both parts are trimmed, so "hello world "
        ' becomes "Hello world".
        Dim strHead As String = (str.First().ToString).ToUpper
        Dim strTail As String = str.Substring(1)
        Return (strHead.Trim + strTail.Trim)

    End Function

#End Region

#Region " RemoveWhitespace(空白文字を除去) "
    ''' <summary>
    ''' 文字列から空白文字を除去する
    ''' </summary>
    ''' <param name="fullString">対象文字列</param>
    ''' <returns>空白文字を除去した文字列</returns>
    ''' <remarks></remarks>
    Public Function RemoveWhitespace(ByVal fullString As String) As String
        ' Char.IsWhiteSpace also matches tabs, line breaks and Unicode spaces.
        Return New String(fullString.Where(Function(x) Not Char.IsWhiteSpace(x)).ToArray())
    End Function
#End Region

#Region " 注意書き消し関数 "
    ''' <summary>
    ''' 注意書き消し関数
    ''' </summary>
    ''' <param name="fullString">全選択された文字列</param>
    ''' <param name="selString">選択した注意書き</param>
    ''' <returns>注意書きを処理した文字列</returns>
    ''' <remarks></remarks>
    Public Function RemoveWhitetext(ByVal fullString As String, ByVal selString As String) As String
        Dim i As Integer

        Try
            ' Everything from the last occurrence onward is cut, so "abc NOTE x" with "NOTE" gives
            ' "abc ". If the text is absent, the text comes back whole.
            i = fullString.LastIndexOf(selString)
            If i < 0 Then Return fullString
            'インデックスをもとに文字列の選択削除
            RemoveWhitetext = fullString.Remove(i)

        Catch ex As Exception
        End Try
    End Function
#End Region

#Region " string型番号をint型に変換 "
    ''' <summary>
    ''' string型の番号をint型に変換して返す
    ''' </summary>
    ''' <param name="num">"string型の番号"</param>
    ''' <returns>変換後の番号</returns>
    Public Function GetNumByString(ByVal num As String) As Integer()
        Dim arr() As String
        Dim result() As Integer
        Dim i As Integer
        ' "1.2.10" gives {1, 2, 10}. A part that is empty or not numeric throws FormatException.
        arr = num.Split(".")
        ReDim result(0 To arr.Length - 1)

        For i = 0 To arr.Length - 1
            result(i) = Convert.ToInt32(arr(i))
        Next
        Return result
    End Function
#End Region

#Region " check encode "
    ''' <summary>
    ''' 渡された文字列中に半角を確認
    ''' </summary>
    ''' <param name="srcString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckEncode(ByVal srcString As String) As Boolean
        Dim strLen As Integer = srcString.Length
        ' Encoding.Default is the system ANSI code page. The result is True only when some
        ' character needs more than one byte there.
        Dim byteLen As Integer = Encoding.Default.GetBytes(srcString).Length
        Dim retVal As Boolean = False
        If strLen < byteLen Then
            retVal = True
        End If
        Return retVal

    End Function
#End Region

#Region " ビデオの種類を判断 "

    ''' <summary>
    ''' ビデオの種類を判断
    ''' </summary>
    ''' <param name="fileName">ファイル名</param>
    ''' <returns>判断結果</returns>
    Public Function IsVideo(ByVal fileName As String) As Boolean
        Dim extList = "|mp4|"

        If String.IsNullOrEmpty(fileName) Then Return True
        Dim ext = Path.GetExtension(fileName)
        If ext.Length <= 2 Then Return False

        Return extList.Contains("|" & ext.Substring(1).ToLower() & "|")
    End Function

#End Region

#Region " 文字列を最大の長さを指定する "
    ''' <summary>
    ''' 文字列を最大の長さを指定する
    ''' </summary>
    ''' <param name="src">文字列</param>
    ''' <param name="length">最大の長さ</param>
    ''' <returns>結果</returns>
    Public Function TrimString(ByVal src As String, ByVal length As Integer) As String
        Dim srcCharArr As Char() = src.ToCharArray()

        Dim srcByteArr As Byte() = Encoding.Unicode.GetBytes(srcCharArr)

        ' length counts UTF-16 bytes at two per character, so length 10 keeps 5 characters and
        ' then appends ConstCharacters.SPRIT.
        Return If(Encoding.Unicode.GetByteCount(src) > length, _
                             Encoding.Unicode.GetString(srcByteArr, 0, length) & ConstCharacters.SPRIT, _
                             Encoding.Unicode.GetString(srcByteArr))
    End Function
#End Region

End Module
