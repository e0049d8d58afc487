Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports log4net

Namespace Cryptos
Public Module CryptoString

    Private Logger As ILog = LogManager.GetLogger(GetType(CryptoString))

    ''' <summary>
    ''' Both functions use this key and the IV below, so text from Enctrypt can only be read back
    ''' through Decrypt while the two arrays stay the same.
    ''' </summary>
    Private ReadOnly key_128() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private ReadOnly iv_128() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    ''' <summary>
    ''' Undoes Enctrypt: Base64 text is decoded, decrypted with RijndaelManaged's default CBC mode
    ''' and PKCS7 padding, and read back as UTF-8; null or empty input yields an empty string.
    ''' </summary>
    Public Function Decrypt(ByVal str As String) As String
        Dim decryptText As String
        If String.IsNullOrEmpty(str) Then
            Return ""
        End If
        Try
            Using AES As New RijndaelManaged()
                Dim toEncryptArray As Byte() = Convert.FromBase64String(str)

                Using ms As New MemoryStream(toEncryptArray)
                    Using decryptor As ICryptoTransform = AES.CreateDecryptor(key_128, iv_128)
                        Using decryptStream As CryptoStream = New CryptoStream(ms, decryptor, CryptoStreamMode.[Read])
                            ' The buffer is as long as the ciphertext, which is never shorter than
                            ' the plaintext, so the bytes past the plaintext stay zero.
                            Dim result(toEncryptArray.Length - 1) As Byte
                            decryptStream.Read(result, 0, result.Length)
                            decryptText = Encoding.UTF8.GetString(result)
                            Dim pos As Integer
                            ' Cuts off those zero bytes: a 5-byte plaintext comes from 16 bytes of
                            ' ciphertext, so 11 NUL characters follow it and the text is cut at
                            ' index 5.
                            pos = decryptText.IndexOf(Chr(0))
                            If (pos >= 0) Then
                                decryptText = decryptText.Remove(pos)
                            End If
                        End Using
                    End Using
                End Using
            End Using
            Return decryptText
        Catch ex As Exception
            ' Invalid Base64, a wrong block length or bad padding ends up here, and the caller
            ' gets the input back unchanged instead of an exception.
            Logger.ErrorFormat(My.Resources.Message6002, ex.Message)
            Return str
        End Try
    End Function

    Public Function Enctrypt(ByVal str As String) As String
        Try

            Dim toEncryptArray As Byte() = Encoding.UTF8.GetBytes(str)
            Dim returnvalue As String
            Dim mStream As New MemoryStream(toEncryptArray.Length)
            Using (mStream)
                Using AES As New RijndaelManaged()
                    Using encryptor As ICryptoTransform = AES.CreateEncryptor(key_128, iv_128)
                        Using encryptStream As CryptoStream = New CryptoStream(mStream, encryptor, CryptoStreamMode.Write)
                            encryptStream.Write(toEncryptArray, 0, toEncryptArray.Length)
                            ' Writes the last block with its padding, so 5 input bytes give 16
                            ' encrypted bytes.
                            encryptStream.FlushFinalBlock()
                        End Using
                    End Using
                End Using
                ' ToArray still returns the written bytes even though the CryptoStream has already
                ' closed the stream.
                returnvalue = Convert.ToBase64String((mStream.ToArray))
            End Using
            Return returnvalue
        Catch ex As Exception
            Logger.ErrorFormat(My.Resources.Message6002, ex.Message)
            Return str
        End Try
    End Function

    ''' <summary>
    ''' Returns the file's MD5 digest as 16 uppercase hex pairs joined by hyphens, 47 characters in
    ''' all.
    ''' </summary>
    Public Function GetMD5(fileName As String) As String
        Dim result As String = String.Empty
        Dim aFileSystem As FileStream = Nothing

        Try
            aFileSystem = New IO.FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim md5Hasher As MD5 = MD5.Create()
            result = BitConverter.ToString(md5Hasher.ComputeHash(aFileSystem))
        Finally
            ' There is no Catch, so a missing or unreadable file throws to the caller after the
            ' stream is closed.
            If (aFileSystem IsNot Nothing) Then
                aFileSystem.Close()
                aFileSystem.Dispose()
            End If
        End Try

        Return result
    End Function
End Module
End Namespace
