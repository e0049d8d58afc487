Imports System.Security.Cryptography
Imports System.Text
Namespace LicenseMgr
Public MustInherit Class BaseAES

#Region "AES"
    ''' <summary>
    ''' Shared key bytes used by every EncryptData and DecryptData call; SetKey builds it from a
    ''' string, and Encrypt and Decrypt accept it only when it is exactly 32 bytes long.
    ''' </summary>
    Public Shared Property AesKey As Byte()

#Region "AES加解密"

    ''' <summary>
    ''' AES解密
    ''' </summary>
    ''' <param name="encryptStr">密文</param>
    Public Shared Function DecryptData(ByVal encryptStr As String) As String
        Dim decryptStr As String = String.Empty
        Try
            ' When no key has been set, the key is loaded from DefaultKey on first use, so the
            ' parameterless constructor is enough to start using the class.
            Dim keyIsNull As Boolean = (AesKey Is Nothing)
            If keyIsNull Then
                SetKey(DefaultKey)
            End If
            ' SetKey leaves AesKey as Nothing for an empty DefaultKey, so the call returns an
            ' empty string instead of reaching Decrypt.
            Dim hasKey As Boolean = (AesKey IsNot Nothing)
            If Not hasKey Then
                Return decryptStr
            End If
            ' Decrypt throws on a wrong key length or empty ciphertext; the Catch turns those into
            ' an empty string, which callers cannot tell apart from an empty plaintext.
            decryptStr = Decrypt(encryptStr)
        Catch
            decryptStr = String.Empty
        End Try

        Return decryptStr
    End Function

    ''' <summary>
    ''' AES加密
    ''' </summary>
    ''' <param name="plainStr">明文</param>
    Public Shared Function EncryptData(ByVal plainStr As String) As String
        Dim encryptStr As String = String.Empty
        Try
            Dim keyIsNull As Boolean = (AesKey Is Nothing)
            If keyIsNull Then
                SetKey(DefaultKey)
            End If
            Dim hasKey As Boolean = (AesKey IsNot Nothing)
            If Not hasKey Then
                Return encryptStr
            End If
            ' If Encrypt fails inside its own Try, it returns Nothing, so EncryptData can return
            ' Nothing rather than an empty string.
            encryptStr = Encrypt(plainStr)
        Catch
            encryptStr = String.Empty
        End Try

        Return encryptStr
    End Function

    ''' <summary>
    ''' Shared and writable, so the keyed constructor changes it for every later lazy key load.
    ''' </summary>
    Public Shared DefaultKey As String = "YOUR_DEFAULT_AES_KEY"

    Sub Dispose()


        ' Clears the shared key for all users of the class; the next EncryptData or DecryptData
        ' call reloads it from DefaultKey.
        AesKey = Nothing

    End Sub

    Sub New()
    End Sub

    Sub New(ByVal keyText As String)
        ' Nothing or an empty string keeps the current DefaultKey, which is then applied at once.
        If Not String.IsNullOrEmpty(keyText) Then
            DefaultKey = keyText
        End If
        SetKey(DefaultKey)
    End Sub

    ''' <summary>
    ''' AES解密
    ''' </summary>
    ''' <param name="a">密文</param>
    Private Shared Function Decrypt(ByVal a As Object) As String
        Dim decryptString = ""

        Dim isKeyNull As Boolean = AesKey Is Nothing
        If (isKeyNull) Then
            Throw New Exception("密钥不能为空")
        End If

        Dim keyIsWrong As Boolean = (AesKey.Length <> 32)
        If (keyIsWrong) Then
            Throw New Exception("密钥不正确")
        End If

        If (String.IsNullOrEmpty(a)) Then
            Throw New Exception("密文不能为空")
        End If

        ' ECB with PKCS7 sets no IV; each 16-byte block is processed on its own.
        Dim req As New RijndaelManaged() With {
            .Key = AesKey,
            .Mode = CipherMode.ECB,
            .Padding = PaddingMode.PKCS7
            }

        Try
            ' Invalid Base64 or wrong padding raises here and ends in the Catch, giving an empty
            ' string.
            Dim result As Byte() = Convert.FromBase64String(a)

            Dim decryptor As ICryptoTransform = req.CreateDecryptor()

            result = decryptor.TransformFinalBlock(result, 0, result.Length)
            decryptString = System.Text.Encoding.UTF8.GetString(result)

        Catch ex As Exception
            decryptString = ""
        End Try

        Return decryptString
    End Function

    ''' <summary>
    ''' AES加密
    ''' </summary>
    ''' <param name="a">明文</param>
    Private Shared Function Encrypt(ByVal a As Object) As String
        Dim encryptString = ""

        Dim isKeyNull As Boolean = AesKey Is Nothing
        If (isKeyNull) Then
            Throw New Exception("密钥不能为空")
        End If

        Dim keyIsWrong As Boolean = (AesKey.Length <> 32)
        If (keyIsWrong) Then
            Throw New Exception("密钥不正确")
        End If

        If (String.IsNullOrEmpty(a)) Then
            Throw New Exception("明文密钥不能为空")
        End If

        Dim req As New RijndaelManaged() With {
        .Key = AesKey,
        .Mode = CipherMode.ECB,
        .Padding = PaddingMode.PKCS7
        }

        Try
            ' Decrypt reads the bytes back as UTF-8, which matches ASCII for characters below 128.
            Dim data As Byte() = System.Text.Encoding.ASCII.GetBytes(a)

            Dim transform As ICryptoTransform = req.CreateEncryptor()

            Dim result() As Byte
            result = transform.TransformFinalBlock(data, 0, data.Length)

            ' Example: 5 plaintext bytes pad to one 16-byte block, which becomes 24 Base64
            ' characters.
            encryptString = Convert.ToBase64String(result, 0, result.Length)
        Catch ex As Exception
            encryptString = Nothing
        End Try

        Return encryptString
    End Function

    ''' <summary>
    ''' 密钥转字节
    ''' </summary>
    ''' <param name="a">密钥，string</param>
    Private Shared Sub SetKey(ByVal a As Object)
        ' An empty key leaves AesKey unchanged.
        Dim keyIsNull As Boolean = String.IsNullOrEmpty(a)
        If keyIsNull Then
            Return
        End If
        ' Length counts characters, not UTF-8 bytes.
        Dim keyIsShort As Boolean = DirectCast(a, String).Length <= 32
        If keyIsShort Then
            AesKey = New Byte(31) {}
            Try
                Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(a)
                ' Example: "abc" gives its 3 bytes followed by 29 zeros; UTF-8 bytes beyond 32 are
                ' dropped.
                For l As Integer = 0 To 31
                    If (l >= b.Length) Then
                        AesKey(l) = 0
                    Else
                        AesKey(l) = b(l)
                    End If
                Next
            Catch ex As Exception
                AesKey = Nothing
            End Try
        Else
            Try
                ' Takes the first 32 characters; the result is 32 bytes only if each of them is a
                ' single UTF-8 byte, otherwise Encrypt and Decrypt reject the key.
                AesKey = System.Text.Encoding.UTF8.GetBytes(DirectCast(a, String).Substring(0, 32))
            Catch ex As Exception
                AesKey = Nothing
            End Try
        End If
    End Sub

#End Region

#End Region

End Class
End Namespace
