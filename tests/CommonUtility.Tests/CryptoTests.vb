''' <summary>
''' Checks that EncryptString gives upper-case hex that DecryptString turns back with the same
''' two-letter password, and not with another.
''' </summary>
Public Class CryptoTests

    <Fact>
    Public Sub EncryptStringRoundTripsWithAPasswordThatIsNotEightCharacters()
        Dim clear As String = "Licence text ü 123"
        Dim encrypted As String = CommonUtility.Utils.EncryptString(clear, "pw")

        Assert.NotEqual(clear, encrypted)
        Assert.Matches("^[0-9A-F]+$", encrypted)
        Assert.Equal(clear, CommonUtility.Utils.DecryptString(encrypted, "pw"))
        Assert.NotEqual(clear, CommonUtility.Utils.DecryptString(encrypted, "other"))
    End Sub

End Class
