Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32


Partial Public Class Utils
    ''' <summary>
    ''' Decrypt the given string using the specified password.
    ''' </summary>
    ''' <param name="EncryptString">The string to decrypt.</param>
    ''' <param name="Password">The password with which to decrypt.</param>
    ''' <returns>The decrypted string or the original string if decrypting failed.</returns>
    Public Shared Function DESDecode(EncryptString As String, Optional Password As String = "") As String

        Dim DESDecoding As String
        Dim UseHashing As Boolean
        Dim des As DESCryptoServiceProvider
        Dim adValue As Integer
        Dim counter As Integer
        Dim ResultsStream As MemoryStream
        Dim DecryptStream As CryptoStream

        Try

            EncryptString = Trim(EncryptString)

            UseHashing = (Not String.IsNullOrEmpty(EncryptString))

            If UseHashing Then

                Password = CommonUtility.Utils.preventInject(Password)

                ' Create the new cryptoprovider for DES Symmetric encryption.

                des = New DESCryptoServiceProvider

                ' Generate Bytes from HEX String

                Dim dataToDecrypt(CInt(EncryptString.Length / 2 - 1)) As Byte

                For counter = 0 To dataToDecrypt.Length - 1
                    adValue = Convert.ToInt32(EncryptString.Substring(counter * 2, 2), 16)
                    dataToDecrypt(counter) = CByte(adValue)
                Next

                des.Key = ASCIIEncoding.ASCII.GetBytes(Password)
                des.IV = ASCIIEncoding.ASCII.GetBytes(Password)

                ' Setup the decoding method and convert the string to the bytearray that DES expects

                ResultsStream = New MemoryStream

                ' Set the cryptostream up to DEcode

                DecryptStream = New CryptoStream(ResultsStream, des.CreateDecryptor(), _
                                      CryptoStreamMode.Write)

                ' Crap the value into the encoder.

                DecryptStream.Write(dataToDecrypt, 0, dataToDecrypt.Length)
                DecryptStream.FlushFinalBlock()

                Dim sb As New StringBuilder

                ' Get the result

                DESDecoding = Encoding.UTF8.GetString(ResultsStream.ToArray)

            Else

                DESDecoding = String.Empty

            End If

        Catch ex As Exception

            ' If failure, return the same string

            DESDecoding = EncryptString

        End Try

        Return DESDecoding

    End Function
    ''' <summary>
    ''' Decrypt the given Base64 string using the specified password.
    ''' </summary>
    ''' <param name="EncryptString">The string to decrypt.</param>
    ''' <param name="Password">The password with which to decrypt.</param>
    ''' <returns>The decrypted string or the original string if decrypting failed.</returns>
    Public Shared Function DESDecodeWithBase64(EncryptString As String, Optional Password As String = "") As String

        Dim DESDecoding As String

        Try
            Password = CommonUtility.Utils.preventInject(Password)

            ' Generate Bytes from Base64 String

            Dim dataToDecrypt() As Byte = System.Convert.FromBase64String(EncryptString)

            ' Create the new cryptoprovider for DES Symmetric encryption.

            Using des As New DESCryptoServiceProvider

                des.Key = ASCIIEncoding.ASCII.GetBytes(Password)
                des.IV = ASCIIEncoding.ASCII.GetBytes(Password)

                ' Setup the decoding method and convert the string to the bytearray that DES expects

                Dim ResultsStream As New MemoryStream

                ' Set the cryptostream up to DEcode

                Using DecryptStream As New CryptoStream(ResultsStream, des.CreateDecryptor(), _
                                      CryptoStreamMode.Write)

                    ' Crap the value into the encoder.
                    DecryptStream.Write(dataToDecrypt, 0, dataToDecrypt.Length)

                    DecryptStream.FlushFinalBlock()
                    DecryptStream.Close()

                End Using

                DESDecoding = Encoding.UTF8.GetString(ResultsStream.ToArray)
                ResultsStream.Close()
                Return DESDecoding

            End Using
        Catch ex As Exception

        End Try

        DESDecoding = EncryptString

        Return DESDecoding

    End Function


    ''' <summary>
    ''' Encrypt the given string using the specified password.
    ''' </summary>
    ''' <param name="ClearString">The string to encrypt.</param>
    ''' <param name="Password">The password with which to encrypt.</param>
    ''' <returns>The encrypted string or the original string if encryption failed.</returns>
    Public Shared Function DESEncode(ClearString As String, Optional Password As String = "") As String

        Dim DESEncoding As String

        Dim bytValue() As Byte

        Try
            Password = CommonUtility.Utils.preventInject(Password)

            ' Create the new cryptoprovider for DES Symmetric encryption.
            Dim des As New DESCryptoServiceProvider

            ' Setup the encoding schema and convert the string to the bytearray that DES expects
            Dim ResultStream As MemoryStream
            Dim CryptStream As CryptoStream

            Dim sb As StringBuilder
            Dim intString() As Byte

            bytValue = System.Text.UTF8Encoding.UTF8.GetBytes(ClearString)

            des.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Password)

            des.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(Password)

            ' Set the cryptostream up to encode
            ResultStream = New MemoryStream
            CryptStream = New CryptoStream(ResultStream, des.CreateEncryptor(), CryptoStreamMode.Write)

            ' Crap the value into the encoder.
            CryptStream.Write(bytValue, 0, bytValue.Length)

            CryptStream.FlushFinalBlock()

            ' Get the encoded string.

            sb = New StringBuilder

            intString = ResultStream.ToArray

            Dim jj As Integer = 0

            While (jj < intString.Length)

                sb.AppendFormat("{0:X2}", intString(jj))

                jj += 1

            End While

            DESEncoding = sb.ToString()

        Catch ex As Exception

            DESEncoding = ClearString

        End Try

        Return DESEncoding

    End Function
    ''' <summary>
    ''' Encrypt the given string using the specified password.
    ''' </summary>
    ''' <param name="ClearString">The string to encrypt.</param>
    ''' <param name="Password">The password with which to encrypt.</param>
    ''' <returns>The encrypted Base64 string or the original string if encryption failed.</returns>
    Public Shared Function DESEncodeEncodeWithBase64(ClearString As String, Optional Password As String = "") As String
        Try

            Password = CommonUtility.Utils.preventInject(Password)

            Dim result As New StringBuilder

            Using des As New DESCryptoServiceProvider

                Dim key() As Byte = ASCIIEncoding.ASCII.GetBytes(Password)
                Dim iv() As Byte = ASCIIEncoding.ASCII.GetBytes(Password)

                Dim byValue() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(ClearString)

                des.Mode = CipherMode.CBC

                des.Key = key
                des.IV = iv

                Dim StrEncode As String = ""

                Using stream = New MemoryStream()

                    Using cstream As CryptoStream = New CryptoStream(stream, des.CreateEncryptor(),
                                                    CryptoStreamMode.Write)
                        cstream.Write(byValue, 0, byValue.Length)
                        cstream.FlushFinalBlock()

                        StrEncode = Convert.ToBase64String(stream.ToArray())

                    End Using

                End Using

                Return StrEncode

            End Using
        Catch ex As Exception
        End Try
        Return ClearString

    End Function

    Public Shared Sub EnableInternetExplorerActiveScripting()

        Dim i As Integer
        Dim n As Integer
        Dim scriptKey As String

        Try

            Dim scriptKeys As String() =
                                   {
                                       "SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_UNSAFE_SCRIPTING",
                                       "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_UNSAFE_SCRIPTING"
                                   }

            n = scriptKeys.Length

            For i = 0 To n - 1

                scriptKey = scriptKeys(i)

                Registry.CurrentUser.OpenSubKey(scriptKey, True).SetValue(IO.Path.GetFileName(Application.ExecutablePath), 0)

            Next

        Catch ex As Exception
        End Try


    End Sub


    Public Shared Function EncryptString(ClearString As String, Optional Password As String = "") As String
        Dim a_return As String

        Try

            Dim UseHashing As Boolean

            UseHashing = (Not String.IsNullOrEmpty(ClearString))

            If UseHashing Then

                Password = CommonUtility.Utils.preventInject(Password)

                Dim DESEncoding As String = DESEncode(ClearString, Password)
                a_return = DESEncoding
                Return a_return

            Else

                a_return = ClearString
                Return a_return

            End If

        Catch ex As Exception

        End Try

        a_return = ClearString

        Return a_return

    End Function
    Friend Shared Function NormalizeText(text As Object) As String

        text = CStr(text).Replace(" ", "")

        Return CStr(text)
    End Function
    Public Shared Sub FixHostsEntryForSupportDomain()

        Dim hostsFileExists As Boolean

        Dim lines As String()

        Dim newLinesSb As System.Text.StringBuilder

        Dim hasFound As Boolean

        Try

            Dim hostsFilePath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.System) + "\drivers\etc\hosts"

            hostsFileExists = System.IO.File.Exists(hostsFilePath)

            If hostsFileExists Then

                lines = System.IO.File.ReadAllLines(hostsFilePath)

                newLinesSb = New System.Text.StringBuilder()

                hasFound = False

                For Each line As String In lines

                    If Trim(line).StartsWith("#conedHosts#") OrElse Not line.Contains("support.vendorshop.example") Then

                        newLinesSb.AppendLine(line)

                    Else

                        hasFound = True

                    End If

                Next

                If hasFound Then

                    If Not WriteTextToFile(hostsFilePath, newLinesSb.ToString()) Then Return

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub


    Public Shared Function ForceCanonicalPathAndQuery(uri As Uri) As Boolean

        Try

            Dim paq As String = uri.PathAndQuery
            ' need to access PathAndQuery

            Dim flagsFieldInfo As FieldInfo = GetType(Uri).GetField("m_Flags", BindingFlags.Instance Or BindingFlags.NonPublic)

            Dim flags As ULong = CULng(flagsFieldInfo.GetValue(uri))

            flagsFieldInfo.SetValue(uri, flags And Not &H30UL)

            Return True

        Catch ex As Exception
        End Try

        Return False

    End Function

    Public Shared Function FormatSizeFromByte(ByVal size As Double, Optional ByVal decimals As Integer = 2) As String

        Dim unit() As String

        Dim tmpSize As Double, indexUnit As Double, result As Double

        unit = New String() {"B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}

        tmpSize = size

        indexUnit = 0

        While tmpSize >= 1024 And indexUnit < unit.Length

            tmpSize /= 1024

            indexUnit += 1

        End While

        result = Math.Round(tmpSize, decimals)

        Return result.ToString() & " " & unit(CInt(indexUnit))

    End Function

    ''' <summary>
    ''' Clean the password for DES: only ASCII letters and digits are kept, and the result is
    ''' padded with "0" or cut to the 8 characters that DES takes as key and IV.
    ''' </summary>
    Public Shared Function preventInject(ByVal Password As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(Password, String.Empty)
            If AscW(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then sb.Append(c)
        Next
        Return sb.ToString().PadRight(8, "0"c).Substring(0, 8)
    End Function

    ''' <summary>
    ''' Write the text to the file, replacing it.
    ''' </summary>
    ''' <returns>True if the file was written.</returns>
    Public Shared Function WriteTextToFile(ByVal path As String, ByVal text As String) As Boolean
        Try
            File.WriteAllText(path, text)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
