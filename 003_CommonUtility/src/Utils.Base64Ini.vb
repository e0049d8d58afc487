' Provides two stateless helpers: Base64 turns text into UTF-8 Base64 and back, and INI reads and
' writes Windows INI values through the ANSI kernel32 profile functions. Decode calls Encode to
' check its own result, so the trimming in Encode decides which inputs Decode accepts.
Imports System.IO
Imports System.Text

Partial Public Class Utils
    Public Class Base64
        Public Shared Function Decode(content As String, Optional returnOriginalValue As Boolean = False) As String
            Dim returnValue As String
            If Not String.IsNullOrEmpty(content) Then
                Dim originalContent As String = content
                Try
                    ' Spaces are removed anywhere in the string and other whitespace only at the
                    ' ends, before the length check.
                    content = content.Replace(Chr(32), "").Trim()
                    If content.Length Mod 4 = 0 Then
                        Dim buffer As Byte() = Convert.FromBase64String(content)
                        Dim decoded As String = Encoding.UTF8.GetString(buffer)
                        ' Round-trip check. Decoded text with whitespace at its ends fails because
                        ' Encode trims first: "IA==" decodes to " ", Encode(" ") returns "", so
                        ' the input is rejected.
                        If Encode(decoded) = content Then
                            Return decoded
                        End If
                    End If

                Catch ex As Exception
                End Try
                ' Every rejection ends up here: wrong length, invalid characters, a thrown
                ' exception or a failed round trip. The caller picks an empty string or the
                ' untouched original, with its spaces.
                Dim returnEmpty As Boolean = Not returnOriginalValue
                If returnEmpty Then
                    returnValue = String.Empty
                Else
                    returnValue = originalContent
                End If
            Else
                returnValue = String.Empty
            End If
            Return returnValue
        End Function

        Public Shared Function Encode(content As String) As String
            Dim returnValue As String
            ' Leading and trailing whitespace is dropped before encoding, so input that is only
            ' whitespace gives an empty string.
            content = content.Trim()
            If String.IsNullOrEmpty(content) Then
                returnValue = String.Empty
            Else
                returnValue = Trim(Convert.ToBase64String(Encoding.UTF8.GetBytes(content)))
            End If
            Return returnValue
        End Function
    End Class

    Public Class INI
        Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (
                                    ByVal lpAppName As String,
                                    ByVal lpKeyName As String,
                                    ByVal lpDefault As String,
                                    ByVal lpReturnedString As StringBuilder,
                                    ByVal nSize As Integer,
                                    ByVal lpFileName As String) As Integer

        Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (
                                    ByVal lpAppName As String,
                                    ByVal lpKeyName As String,
                                    ByVal lpString As String,
                                    ByVal lpFileName As String) As Integer

        Public Shared Function GetINI(Section As String, Key As String, Value As String, FileName As String) As String
            Dim inFile As Boolean = File.Exists(FileName)
            If inFile Then

                Try
                    Dim nSize As Integer = 1024

                    Dim blankString As StringBuilder

                    Do
                        ' The buffer doubles on each pass, so the sizes run 2048, 4096 and so on,
                        ' and the loop ends only on a fitting result or an exception.
                        nSize = nSize * 2
                        blankString = New StringBuilder(nSize)
                        Dim returnArgs As Integer = GetPrivateProfileString(Section, Key, Value, blankString, blankString.Capacity, FileName)
                        ' GetPrivateProfileString returns Capacity minus one (or minus two) when
                        ' it cuts the text short, so a result that large means it is retried with
                        ' a bigger buffer.
                        Dim tooSmall As Boolean = returnArgs >= blankString.Capacity - 1
                        If Not tooSmall Then
                            Return blankString.ToString()
                        End If
                    Loop

                Catch ex As Exception
                End Try
            End If
            ' Value is also passed as the API default, so it comes back for a missing file, a
            ' missing key or any exception.
            Return Value
        End Function

        Public Shared Function WriteINI(Section As String, Key As String, Value As String, FileName As String) As Long
            Dim r As Long
            Try
                r = WritePrivateProfileString(Section, Key, Value, FileName)
            Catch ex As Exception
                ' -1 marks an exception. Otherwise r holds the API result, which is zero when the
                ' write fails.
                r = -1
            End Try
            Return r
        End Function
    End Class
End Class
