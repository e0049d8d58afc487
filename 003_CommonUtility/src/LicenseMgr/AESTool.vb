Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace LicenseMgr
''' <summary>
''' Provides AES string encryption with a single key, built from the UTF-8 bytes of pkey. The public
''' pair, AES256Encrypt and AES256Decrypt, use ECB mode with zero padding and exchange Base64 text,
''' and they return Nothing instead of throwing. The private pair, AesEncrypt and AesDecrypt, take a
''' caller-supplied IV, use RijndaelManaged's default CBC mode and PKCS7 padding, exchange raw
''' bytes, and throw on empty input. Because the modes and padding differ, output from one pair
''' cannot be read by the other.
''' </summary>
Public Class AESTool

    '计算得到的 Key 字节数组的长度（以位为单位）。将此属性设置为 128、256。
    Private Shared pkey As String = "AES256Key-32Characters1234567890"

    ''' <summary>
    ''' aes256 解密
    ''' </summary>
    ''' <param name="toDecrypt">待解密字符串</param>
    ''' <returns>解密后的字符串</returns>
    Public Shared Function AES256Decrypt(ByVal toDecrypt As String) As String
        ' The key length is the UTF-8 byte count of pkey, and RijndaelManaged only accepts 16, 24
        ' or 32 bytes.
        Dim keyByte As Byte() = Encoding.UTF8.GetBytes(pkey)

        Dim toDecryptBuffer As Byte() = Nothing
        Try
            toDecryptBuffer = Convert.FromBase64String(toDecrypt)
        Catch
            toDecryptBuffer = Nothing
        End Try

        ' The flag is True when the Base64 conversion failed, for example on Nothing or malformed
        ' text, so bad input returns Nothing rather than an exception.
        Dim isBase64 = (toDecryptBuffer Is Nothing)
        If (isBase64) Then
            Return Nothing
        End If

        Dim rm As RijndaelManaged = New RijndaelManaged()
        rm.Key = keyByte
        rm.Mode = CipherMode.ECB
        rm.Padding = PaddingMode.Zeros

        Try
            Dim cTransform As ICryptoTransform = rm.CreateDecryptor()
            ' A buffer whose length is not a multiple of the 16-byte block size makes this throw,
            ' and the catch below turns that into Nothing.
            Dim resultArray As Byte() = cTransform.TransformFinalBlock(toDecryptBuffer, 0, toDecryptBuffer.Length)
            ' Zero padding fills the last block with 0 bytes, so trimming Chr(0) restores the
            ' text; any trailing NUL characters in the original text are lost too.
            Return Encoding.UTF8.GetString(resultArray).TrimEnd(Chr(0))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' aes256 加密
    ''' </summary>
    ''' <param name="toEncrypt">待加密字符串</param>
    ''' <returns>加密后的字符串</returns>
    Public Shared Function AES256Encrypt(ByVal toEncrypt As String) As String
        Dim keyArray As Byte() = Encoding.UTF8.GetBytes(pkey)
        Dim toEncryptArray As Byte() = Nothing

        Try
            ' Passing Nothing makes GetBytes throw, and the catch turns that into a Nothing
            ' result.
            toEncryptArray = Encoding.UTF8.GetBytes(toEncrypt)
        Catch
            toEncryptArray = Nothing
        End Try

        Dim isBase64 = (toEncryptArray Is Nothing)
        If (isBase64) Then
            Return Nothing
        End If

        Dim rm = New RijndaelManaged()
        rm.Key = keyArray
        rm.Mode = CipherMode.ECB
        rm.Padding = PaddingMode.Zeros

        Try
            Dim cTransform As ICryptoTransform = rm.CreateEncryptor()
            ' Zero padding rounds the length up to whole 16-byte blocks; for example, 5 input
            ' bytes become 16 cipher bytes, which encode as 24 Base64 characters.
            Dim resultArray As Byte() = cTransform.TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length)
            Return Convert.ToBase64String(resultArray, 0, resultArray.Length)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Shared Function AesDecrypt(ByVal cipherText As Byte(), ByVal IV As Byte()) As String
        Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(pkey)

        ' An empty array is rejected with ArgumentNullException in the same way as Nothing.
        If cipherText Is Nothing OrElse cipherText.Length <= 0 Then
            Throw New ArgumentNullException("cipherText")
        End If
        If keyBytes Is Nothing OrElse keyBytes.Length <= 0 Then
            Throw New ArgumentNullException("")
        End If
        If IV Is Nothing OrElse IV.Length <= 0 Then
            Throw New ArgumentNullException("")
        End If

        Dim plaintext As String = Nothing

        Using rijAlg As RijndaelManaged = New RijndaelManaged()
            rijAlg.Key = keyBytes
            rijAlg.IV = IV

            Dim decryptor As ICryptoTransform = rijAlg.CreateDecryptor(rijAlg.Key, rijAlg.IV)
            Using msDecrypt As MemoryStream = New MemoryStream(cipherText)

                Using csDecrypt As CryptoStream = New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)

                    Using srDecrypt As StreamReader = New StreamReader(csDecrypt)
                        ' Reading through the CryptoStream decrypts and strips the PKCS7 padding;
                        ' a wrong IV or key surfaces here as an exception or garbled text.
                        plaintext = srDecrypt.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using

        Return plaintext
    End Function

    Private Shared Function AesEncrypt(ByVal plainText As String, ByVal IV As Byte()) As Byte()
        Dim encrypted As Byte()
        Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(pkey)

        If plainText Is Nothing OrElse plainText.Length <= 0 Then
            Throw New ArgumentNullException("")
        End If
        If keyBytes Is Nothing OrElse keyBytes.Length <= 0 Then
            Throw New ArgumentNullException("")
        End If
        If IV Is Nothing OrElse IV.Length <= 0 Then
            Throw New ArgumentNullException("")
        End If

        Using rijAlg As RijndaelManaged = New RijndaelManaged()
            rijAlg.Key = keyBytes
            rijAlg.IV = IV

            Dim encryptor As ICryptoTransform = rijAlg.CreateEncryptor(rijAlg.Key, rijAlg.IV)
            Using msEncrypt As MemoryStream = New MemoryStream()

                Using csEncrypt As CryptoStream = New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)

                    Using swEncrypt As StreamWriter = New StreamWriter(csEncrypt)

                        swEncrypt.Write(plainText)
                    End Using

                    ' This must come after the writer is disposed, because disposing it closes the
                    ' CryptoStream, which flushes the final padded block; ToArray still works on
                    ' the closed MemoryStream.
                    encrypted = msEncrypt.ToArray()
                End Using
            End Using
        End Using

        Return encrypted
    End Function

End Class
End Namespace
