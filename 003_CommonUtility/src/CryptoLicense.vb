Imports System.IO
Imports System.Security.Cryptography

Imports System.Reflection
Imports System.Text

Public Class CryptoLicense
    ''' <summary>
    ''' Stays Nothing until VerifyLicense reaches its final comparison, then holds True or False. An
    ''' early return from VerifyLicense leaves it unchanged.
    ''' </summary>
    Private Shared isValid As Boolean?
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The returned text is UTF-8 encoded and used as the DES key. DES needs exactly 8 key bytes,
    ''' so the string must encode to 8 bytes; otherwise CreateEncryptor or CreateDecryptor throws
    ''' inside the callers' Try blocks and they return Nothing.
    ''' </summary>
    Private Shared Function KeyCryp() As String
        Return "<DESKEY>"
    End Function
    ''' <summary>
    ''' Used as the DES IV in the same way as KeyCryp, so it must also encode to exactly 8 UTF-8
    ''' bytes.
    ''' </summary>
    Private Shared Function IVCryp() As String
        Return "<DES_IV>"
    End Function

    ''' <summary>
    ''' Despite the name, this DES-encrypts the UTF-8 bytes (CBC, PKCS7 padding by default) and
    ''' Base64-encodes the ciphertext. For example, 5 input bytes pad to one 8-byte block, giving 12
    ''' Base64 characters. Any exception inside the Try yields Nothing.
    ''' </summary>
    Public Shared Function base64(ByVal Username As String) As String

        Dim shaM As New System.Security.Cryptography.DESCryptoServiceProvider()
        Dim BString() As Byte = Encoding.UTF8.GetBytes(Username)
        Dim key() As Byte = Encoding.UTF8.GetBytes(KeyCryp())
        Dim IV() As Byte = Encoding.UTF8.GetBytes(IVCryp())
        Dim Valuekey As String = Nothing
        Try
            Using ms As MemoryStream = New MemoryStream()
                Using CStream As CryptoStream = New CryptoStream(ms, shaM.CreateEncryptor(key, IV), CryptoStreamMode.Write)
                    CStream.Write(BString, 0, BString.Length)
                    ' Writes the padded final block so that ms.ToArray holds the complete
                    ' ciphertext; without this call the last block would be missing.
                    CStream.FlushFinalBlock()
                    Valuekey = Convert.ToBase64String(ms.ToArray)
                End Using
            End Using
        Catch ex As Exception
        End Try
        shaM.Clear()
        Return Valuekey
    End Function

    ''' <summary>
    ''' Reverses base64: Base64-decode, DES-decrypt with the same key and IV, then UTF-8-decode.
    ''' Nothing or empty input returns Nothing. Malformed Base64 throws from FromBase64String
    ''' because it runs outside the Try, while a wrong key or bad padding is caught and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function DES(ByVal Pwd As String) As String
        Dim cWord As String
        If Pwd Is Nothing OrElse Pwd = String.Empty Then
            cWord = Nothing
            Return cWord
        Else
            Dim shaM As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = Convert.FromBase64String(Pwd)
            Dim key() As Byte = Encoding.UTF8.GetBytes(KeyCryp())
            Dim IV() As Byte = Encoding.UTF8.GetBytes(IVCryp())
            Dim outStr As String = Nothing
            Try
                Using ms As MemoryStream = New MemoryStream()
                    Using cStream As CryptoStream = New CryptoStream(ms, shaM.CreateDecryptor(key, IV), CryptoStreamMode.Write)
                        cStream.Write(inputByteArray, 0, inputByteArray.Length)
                        cStream.FlushFinalBlock()
                        outStr = Encoding.UTF8.GetString(ms.ToArray())
                    End Using
                End Using
            Catch ex As Exception
            End Try
            shaM.Clear()
            Return outStr
        End If
    End Function

    ''' <summary>
    ''' Derives a DES key and IV from the SHA-1 hash of this assembly's public key and decrypts the
    ''' license code. It appends the decrypted bytes, as Base64, to the user name, takes the MD5 of
    ''' that string, re-encrypts the hash and compares the result with smethod_2.
    ''' </summary>
    Private Shared Sub VerifyLicense()
        If smethod_0() Is Nothing OrElse smethod_0().Length = 0 OrElse smethod_2() Is Nothing OrElse smethod_2().Length = 0 Then
            Return
        End If
        ' SHA-1 always yields 20 bytes, so bytes 2–9 (key) and 10–17 (IV) are always in range.
        Dim publicKeyBytes As Byte() = Assembly.GetExecutingAssembly().GetName().GetPublicKey()
        Using sha1 As New SHA1CryptoServiceProvider()
            publicKeyBytes = sha1.ComputeHash(publicKeyBytes)
        End Using
        Dim licenseText As String = GetLicenseCode()
        Dim key As Byte() = Convert.FromBase64String(licenseText)
        Dim userName As String = smethod_0()
        Using cryptoServiceProvider As New DESCryptoServiceProvider()
            Dim shortKey As Byte() = New Byte(7) {}
            Dim shortIV As Byte() = New Byte(7) {}
            Array.Copy(publicKeyBytes, 2, shortKey, 0, 8)
            Array.Copy(publicKeyBytes, 10, shortIV, 0, 8)
            cryptoServiceProvider.Key = shortKey
            cryptoServiceProvider.IV = shortIV

            Using msEncrypt As New MemoryStream()
                Using csEncrypt As New CryptoStream(msEncrypt, cryptoServiceProvider.CreateDecryptor(), CryptoStreamMode.Write)
                    csEncrypt.Write(key, 0, key.Length)
                End Using
                ' Read only after the CryptoStream is disposed, because disposal flushes the final
                ' block.
                key = msEncrypt.ToArray()
            End Using
            licenseText = Convert.ToBase64String(key)
            userName = userName & licenseText
            ' UTF-32 gives 4 bytes per character. MD5 reduces this to 16 bytes, which encrypt with
            ' padding to 24 bytes, i.e. 32 Base64 characters.
            Dim CodeBytes As Byte() = Encoding.UTF32.GetBytes(userName)
            Using Value1 As New MD5CryptoServiceProvider()
                CodeBytes = Value1.ComputeHash(CodeBytes)
            End Using
            Using msEncrypt As New MemoryStream()
                Using csEncrypt As New CryptoStream(msEncrypt, cryptoServiceProvider.CreateEncryptor(), CryptoStreamMode.Write)
                    csEncrypt.Write(CodeBytes, 0, CodeBytes.Length)
                End Using
                CodeBytes = msEncrypt.ToArray()
            End Using
            If Convert.ToBase64String(CodeBytes) = smethod_2() Then
                isValid = New Boolean?(True)
            Else
                isValid = New Boolean?(False)
                Return
            End If
        End Using
    End Sub


#Region "Hide Function"


    Public Shared Function smethod_0() As String

    End Function

    Public Shared Function smethod_2() As String

    End Function
    Private Shared Function GetLicenseCode() As String

    End Function
#End Region

End Class
