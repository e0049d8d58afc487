' Groups stateless shared helpers: character-code and base-36 conversions, an in-place sort,
' version comparison, stream copying, directory and file cleanup, URL decoding and decryption. The
' methods are independent, except that DeleteAllFilesInDirectory hands each match to DeleteFile.
' Most helpers catch exceptions and fall back to a default, such as an empty string, Nothing, the
' unchanged input or a silent no-op, rather than reporting the error.
Imports System.Runtime.InteropServices
Imports System.Web.HttpUtility
Imports System.Text

Partial Public Class Utils

    Private Declare Ansi Function GetSystemWow64Directory Lib "kernel32.dll" Alias "GetSystemWow64DirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Private Declare Ansi Function GetVolumeInformationA Lib "kernel32" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Long, ByVal lpMaximumComponentLength As Integer, ByVal lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer

    <DllImport("kernel32.dll")>
    Private Shared Function GetVolumeInformation(ByVal RootPathName As String, ByVal VolumeNameBuffer As StringBuilder, ByVal VolumeNameSize As Integer, ByRef VolumeSerialNumber As Integer, ByRef MaximumComponentLength As Integer, ByRef FileSystemFlags As Integer, ByVal FileSystemNameBuffer As System.Text.StringBuilder, ByVal nFileSystemNameSize As Integer) As Boolean
    End Function


    ''' <summary>
    ''' Joins the decimal character codes with no separator, so "AB" gives "6566". The result cannot
    ''' be split back into characters unambiguously.
    ''' </summary>
    Public Shared Function Ascii(ByVal str As String) As String

        Dim Output As String
        Dim StartPosition, TextLen As Integer

        Output = ""

        TextLen = str.Length - 1

        For StartPosition = 0 To TextLen

            ' Mid is 1-based, hence StartPosition + 1.
            Output = Output & Asc(Mid(str, StartPosition + 1, 1))

        Next

        Ascii = Output

    End Function


    ''' <summary>
    ''' 10进制转36进制
    ''' </summary>
    ''' <param name="input">10进制值</param>
    ''' <returns>36进制字符串</returns>
    Public Shared Function Base10To36(ByVal input As Int64) As String
        Try
            ' Zero and negative inputs skip the loop and return String.Empty, so 0 does not come
            ' back as "0".
            If input > 0 Then
                Dim carry As Char() = "0123456789abcdefghijklmnopqrstuvwxyz".ToCharArray()
                Dim stack As New Stack(Of Char)()
                While input <> 0
                    ' Digits are produced least significant first. Stack.ToArray returns them
                    ' top-first, which reverses them into reading order. For example, 100 gives
                    ' 100 Mod 36 = 28 ('s'), then 2 ('2'), producing "2s".
                    stack.Push(carry((input Mod 36)))
                    input = input \ 36
                End While
                Return New String(stack.ToArray())
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' 将36进制字符串转化成10进制
    ''' </summary>
    ''' <param name="input">36进制字符串</param>
    ''' <returns>10进制int64</returns>
    Public Shared Function Base36To10(ByVal input As String) As Int64
        Dim returnValue As Int64 = 0
        Try
            Dim power As Integer = 0
            Dim digits As String = "0123456789abcdefghijklmnopqrstuvwxyz"
            ' The input is lowercased so "2S" and "2s" decode alike. It is reversed so index i
            ' carries the place value 36^i, e.g. "2s" gives 28*1 + 2*36 = 100.
            Dim reversedInput As String = StrReverse(LCase(input))
            Dim intLength As Integer = reversedInput.Length()
            For i As Integer = 0 To intLength
                Dim currentChar As Char = reversedInput(i)
                returnValue += digits.IndexOf(currentChar) * CLng(36 ^ power)
                power += 1
            Next
        Catch ex As Exception
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' 冒泡排序
    ''' </summary>
    Public Shared Function BubbleSort(Ar As Array)
        ' Sorts the passed array in place using late-bound ">" comparison, and returns that same
        ' array. It returns Nothing if any comparison or assignment throws, for example with mixed
        ' element types that cannot be compared.
        Dim returnValue As Object
        Try
            Dim intTheEnd As Integer = Ar.Length - 1
            Dim intPreEndPos As Integer
            Dim blnChangeFlag As Boolean
            Dim i As Integer
            For intSign As Integer = 1 To intTheEnd
                blnChangeFlag = False
                ' After pass k, the k largest elements are already at the end, so each pass stops
                ' one position earlier.
                intPreEndPos = intTheEnd - intSign
                For i = 0 To intPreEndPos
                    If Ar(i) > Ar(i + 1) Then
                        Dim objTmp = Ar(i)
                        Ar(i) = Ar(i + 1)
                        Ar(i + 1) = objTmp
                        blnChangeFlag = True
                    End If
                Next
                ' A pass with no swaps means the array is ordered, so the remaining passes are
                ' skipped.
                If Not blnChangeFlag Then
                    Exit For
                End If
            Next
            returnValue = Ar
        Catch ex As Exception
            returnValue = Nothing
        End Try
        Return returnValue
    End Function

    ''' <summary>
    '''  比较两个版本,如果ver1>ver2 则返回1. ver1==ver2 则返回0. ver1<ver2 则返回-1.
    ''' </summary>
    Public Shared Function CompaireVersion(ByVal ver1 As String, ByVal ver2 As String) As Int16

        Dim returnValue As Int16

        ver1 = Trim(ver1)

        ver2 = Trim(ver2)

        ' Both strings go through System.Version, which compares numerically per component. So
        ' "1.10" is greater than "1.2", and "1.2" is less than "1.2.0" because a missing component
        ' counts as lower. A malformed non-empty string throws from the constructor, and nothing
        ' here catches it.
        If Not String.IsNullOrEmpty(ver1) AndAlso Not String.IsNullOrEmpty(ver2) Then

            Dim ver_class1 As New Version(ver1)

            Dim ver_class2 As New Version(ver2)

            If ver_class1 <= ver_class2 Then

                If ver_class1 = ver_class2 Then

                    returnValue = 0

                Else

                    returnValue = -1

                End If

            Else

                returnValue = 1

            End If

        ElseIf String.IsNullOrEmpty(ver1) AndAlso Not String.IsNullOrEmpty(ver2) Then

            returnValue = -1

        ElseIf Not String.IsNullOrEmpty(ver1) AndAlso String.IsNullOrEmpty(ver2) Then

            returnValue = 1

        Else

            returnValue = 0

        End If

        Return returnValue
    End Function


    ''' <summary>
    ''' 把流数据复制到另外一个流
    ''' </summary>
    ''' <param name="original">原始流</param>
    ''' <param name="destination">目标流</param>
    Public Shared Sub CopyStreamTo(original As IO.Stream, destination As IO.Stream)
        original.CopyTo(destination)
    End Sub

    ''' <summary>
    ''' A directory that already exists is left alone. Creation errors are swallowed, so callers
    ''' must check existence themselves if it matters.
    ''' </summary>
    Public Shared Sub CreateDirectory(ByVal dir As String, Optional ByVal defaultDir As String = "")

        If String.IsNullOrEmpty(dir) Then

            dir = defaultDir

        End If

        If Not String.IsNullOrEmpty(dir) AndAlso Not IO.Directory.Exists(dir) Then

            Try

                IO.Directory.CreateDirectory(dir)

            Catch ex As Exception

            End Try

        End If

    End Sub

    Public Shared Function CurrentThreadIsMainThread() As Boolean
        Return ThreadHelper.CurrentThreadIsMainThread()
    End Function

    Public Shared Function DecodeJSString(ByVal s As String) As String

        ' HttpUtility.UrlDecode turns '+' into a space and decodes %XX escapes.
        Return UrlDecode(s)

    End Function

    ''' <summary>
    ''' DES解密字符串
    ''' </summary>
    ''' <param name="EncryptString">待解密的密文</param>
    ''' <param name="Password">解密的密钥</param>
    ''' <returns>DES解密后的字符</returns>
    Public Shared Function DecryptString(ByVal EncryptString As String, Optional ByVal Password As String = "") As String

        Dim retValue As String

        Try

            ' Empty input is returned unchanged without calling DESDecode.
            If Not String.IsNullOrEmpty(EncryptString) Then

                ' A Nothing password makes Trim throw. The catch then returns the ciphertext
                ' unchanged, the same as any failed decode.
                Password = Password.Trim()

                retValue = DESDecode(EncryptString, Password)

                Return retValue

            End If

        Catch ex As Exception
        End Try

        retValue = EncryptString

        Return retValue

    End Function

    Public Shared Sub DeleteAllFilesInDirectory(ByVal dir As String, ByVal extensionName As String)

        extensionName = LCase(extensionName)

        If IO.Directory.Exists(dir) Then

            ' Searches all subdirectories, not just the top level.
            Dim files = IO.Directory.GetFiles(dir, "*.*", IO.SearchOption.AllDirectories)

            Dim li = files.Length

            For i = 0 To li - 1

                Dim file = files(i)

                ' Dots are stripped and the case is lowered, so extensionName may be "txt", "TXT"
                ' or ".txt". An empty extensionName matches only files with no extension.
                Dim fileExt As String = LCase(IO.Path.GetExtension(file).Replace(".", ""))

                If extensionName = fileExt OrElse extensionName = "." & fileExt Then

                    DeleteFile(file)

                End If
            Next

        End If

    End Sub


    ''' <summary>
    ''' 删除文件
    ''' </summary>
    Public Shared Sub DeleteFile(ByVal file As String)

        If Not String.IsNullOrEmpty(file) Then
            If IO.File.Exists(file) Then

                Try
                    ' Resetting the attributes clears read-only, which would otherwise make
                    ' File.Delete fail. Each step swallows its own error, so a failed attribute
                    ' change still attempts the delete.
                    IO.File.SetAttributes(file, IO.FileAttributes.Normal)
                Catch ex As Exception
                End Try

                Try
                    IO.File.Delete(file)
                Catch ex As Exception
                End Try


            End If
        End If

    End Sub

End Class
