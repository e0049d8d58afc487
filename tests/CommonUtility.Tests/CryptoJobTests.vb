Imports CommonUtility
Imports CommonUtility.Cryptos
Imports CommonUtility.LicenseMgr

Public Class CryptoJobTests

    <Fact>
    Public Sub DesHashesAndBase64GiveTheirKnownResults()
        ' DESEncode gives upper-case hex in 16-character groups, one per 8-byte DES block, and
        ' DESDecode turns it back, non-ASCII text included.
        Dim hex As String = Utils.DESEncode("Licence text ü", "secret12")
        Assert.Matches("^([0-9A-F]{16})+$", hex)
        Assert.Equal("Licence text ü", Utils.DESDecode(hex, "secret12"))
        Dim b64 As String = Utils.DESEncodeEncodeWithBase64("Licence text ü", "secret12")
        ' Re-encoding through Convert gives the same string only if the output is canonical
        ' Base64.
        Assert.Equal(Convert.ToBase64String(Convert.FromBase64String(b64)), b64)
        Assert.Equal("Licence text ü", Utils.DESDecodeWithBase64(b64, "secret12"))

        ' MD5 comes as upper-case hex, the two-argument SHA1 matches HMAC-SHA1 under 'key', and
        ' GetSHA256 returns raw bytes turned into lower-case hex here.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", Utils.MD5("abc"))
        Assert.Equal("DE7C9B85B8B78AA6BC8A7A36F70A90701C9DB4D9", Utils.SHA1("key", "The quick brown fox jumps over the lazy dog"))
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad",
                     BitConverter.ToString(Utils.GetSHA256("abc")).Replace("-", "").ToLower())
        ' Encode trims the outer spaces first; Decode still reads the string with a space inside
        ' it.
        Assert.Equal("aGVsbG8g8J+Yig==", Utils.Base64.Encode(" hello 😊 "))
        Assert.Equal("hello 😊", Utils.Base64.Decode("aGVsbG8g 8J+Yig=="))
    End Sub

    <Fact>
    Public Sub DesPasswordIsCleanedToEightCharactersAndAWrongOneFails()
        ' Only ASCII letters and digits count, padded or cut to eight.
        Dim hex As String = Utils.DESEncode("abc", "pw")
        ' Cleaning keeps 'pw000000extra' and cuts it to 'pw000000', which decodes what 'pw'
        ' encoded.
        Assert.Equal("abc", Utils.DESDecode(hex, "p-w!000000extra"))
        Assert.NotEqual("abc", Utils.DESDecode(hex, "pv"))
        Assert.NotEqual("abc", Utils.DESDecodeWithBase64(Utils.DESEncodeEncodeWithBase64("abc", "pw"), "pv"))
    End Sub

    <Fact>
    Public Sub DesAndBase64GiveTheInputBackWhenItCannotBeDecoded()
        Assert.Equal("not hex", Utils.DESDecode("not hex", "pw"))
        Assert.Equal("%%%%", Utils.DESDecodeWithBase64("%%%%", "pw"))
        Assert.Equal(String.Empty, Utils.DESDecode("   ", "pw"))
        Assert.Equal(String.Empty, Utils.EncryptString("", "pw"))
        ' Bytes that Decode cannot turn into text give an empty string by default; passing True
        ' returns the input unchanged, space included.
        Assert.Equal(String.Empty, Utils.Base64.Decode("abcd"))
        Assert.Equal("ab cd", Utils.Base64.Decode("ab cd", True))
    End Sub

    <Fact>
    Public Sub CryptoStringRoundTripsAndLogsWhatItCannotDecrypt()
        Dim encrypted As String = CryptoString.Enctrypt("serial-42")
        Assert.NotEqual("serial-42", encrypted)
        Assert.Equal("serial-42", CryptoString.Decrypt(encrypted))
        Assert.Equal("Grüße, 你好 serial-42", CryptoString.Decrypt(CryptoString.Enctrypt("Grüße, 你好 serial-42")))
        ' Decrypt maps Nothing to an empty string, while Enctrypt hands Nothing back.
        Assert.Equal("", CryptoString.Decrypt(Nothing))
        ' A bad input goes through the Catch block, which logs and hands the input back.
        Assert.Equal("not base64!", CryptoString.Decrypt("not base64!"))
        Assert.Equal(Nothing, CryptoString.Enctrypt(Nothing))
    End Sub

    <Fact>
    Public Sub AesToolRoundTripsWithoutPaddingLeftOver()
        Dim encrypted As String = AESTool.AES256Encrypt("licence data")
        ' Twelve bytes of text fill one 16-byte AES block, which is 24 Base64 characters.
        Assert.Equal(24, encrypted.Length)
        Assert.Equal("licence data", AESTool.AES256Decrypt(encrypted))
        Assert.Null(AESTool.AES256Decrypt("not base64!"))
        ' 'AAAA' decodes to three bytes, not a whole block, and gives Nothing just like invalid
        ' Base64.
        Assert.Null(AESTool.AES256Decrypt("AAAA"))
    End Sub

    <Fact>
    Public Sub BaseAesRoundTripsWithItsKeyAndRefusesAWrongOne()
        Try
            ' AesKey is shared state, so it is cleared to the default before the checks and again
            ' in Finally.
            BaseAES.AesKey = Nothing
            Dim encrypted As String = OnlineActivateAES.j.EncryptData("activation")
            Assert.Equal("activation", OnlineActivateAES.j.DecryptData(encrypted))
            Assert.Equal("", OnlineActivateAES.j.EncryptData(""))

            BaseAES.AesKey = Text.Encoding.UTF8.GetBytes("another key of thirty-two bytes!")
            ' Another key makes DecryptData give an empty string instead of throwing.
            Assert.Equal("", OnlineActivateAES.j.DecryptData(encrypted))
            BaseAES.AesKey = New Byte(15) {}
            Assert.Equal("", OnlineActivateAES.j.EncryptData("activation"))
        Finally
            BaseAES.AesKey = Nothing
        End Try
    End Sub

End Class
