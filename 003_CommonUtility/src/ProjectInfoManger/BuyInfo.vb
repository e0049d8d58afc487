' Builds the purchase URL for a chosen checkout provider and appends tracking parameters made from
' an optional link ID, the current time and the UI language code. Initialize copies a link ID from
' the registry into AppInfo.LinkID, so it must run before getBuyNowUrl for that ID to appear in
' the parameters. For the default provider, a URL stored in the registry wins. Otherwise the URL
' is assembled from the vendor and product IDs, optionally with a code taken from the installer
' file name recorded in the registry.
Imports System.Text.RegularExpressions
Imports CommonUtility.LangUtils
Namespace ProjectInfoManger
Public Class BuyInfo
    Private buyLink As String
    Public Enum CheckoutType
        OfficialWebsite
        mycommerce
        avangate
        shareit
        payproglobal
        swreg
        Checkout2
        cleverbridge
        Stripe
        bluesnap
        fastspring
    End Enum
    Private Shared buynowUrl As String = ""
    Public Shared Sub Initialize()
        GetLinkIDForCheckout()
    End Sub
    ''' <summary>
    ''' IsR picks the provider and defaults to mycommerce; providers without their own branch get
    ''' Urls.Store.
    ''' </summary>
    Public Shared Function getBuyNowUrl(Optional IsR As CheckoutType = CheckoutType.mycommerce) As String
        Dim result As String
        Dim buyUrl As String = String.Empty
        Dim urlParams As String = String.Empty
        Dim currentTime As DateTime
        ' With no link ID, the parameter string leaves out both the ID and the separator that
        ' would follow it.
        If AppInfo.LinkID = "" Then
            currentTime = DateTime.Now
            urlParams = currentTime.ToString("[string 7916]") & "[string 7956]" & Languages.GetLanguageCode(LangHelper.lang)
        Else
            currentTime = DateTime.Now
            urlParams = AppInfo.LinkID & "[string 7430]" & currentTime.ToString("[string 7916]") & "[string 7956]" & Languages.GetLanguageCode(LangHelper.lang)
        End If
        ' The prefix depends only on whether the provider is mycommerce, so swreg gets the same
        ' prefix as every other provider.
        If IsR = CheckoutType.mycommerce Then
            urlParams = "[string 7970]" & urlParams
        Else
            urlParams = "[string 7988]" & urlParams
        End If
        If IsR = CheckoutType.mycommerce Then
            Dim savedUrlDefault As String = String.Empty
            Dim commerceUrlDefault As String = String.Empty
            Dim installerPathDefault As String = String.Empty
            Dim codePattern As New Regex("[string 7996]")
            Dim regKeys As New RegistryKeys("[string 8024]")
            ' A non-empty stored URL is returned exactly as read, with none of the time or
            ' language parameters added.
            Dim savedUrl As String = regKeys.GetRegVal("[string 8054]" & AppInfo.CompanyName & "[string 198]" & AppInfo.RegistryName & "[string 8138]", "[string 8146]", savedUrlDefault)
            If Not String.IsNullOrEmpty(savedUrl) Then
                buyUrl = savedUrl
            Else
                Dim commerceKeys As New RegistryKeys("[string 4674]")
                Dim commerceUrl As String = regKeys.GetRegVal("[string 8054]" & AppInfo.CompanyName & "[string 198]" & AppInfo.RegistryName & "[string 8138]", "[string 8146]", commerceUrlDefault)
                If Not String.IsNullOrEmpty(commerceUrl) Then
                    buyUrl = commerceUrl
                Else
                    ' This is the fallback URL when neither registry value is set; the suffixes
                    ' below decide whether a code is inserted before the parameters.
                    buyUrl = "[string 8162]" & AppInfo.VendorID & "[string 3972]" & AppInfo.ProductBuyID
                    Dim installerPath As String = commerceKeys.GetRegVal("[string 7436]" & AppInfo.CompanyName & "[string 198]" & AppInfo.RegistryName & "[string 8264]", "[string 8284]", installerPathDefault)
                    Dim promoParam As String = String.Empty
                    If String.IsNullOrEmpty(installerPath) Then
                        buyUrl = buyUrl & "[string 8310]" & urlParams
                    Else
                        installerPath = installerPath.Trim()
                        ' Only a quoted path is parsed for a code; an unquoted path falls back to
                        ' the plain parameters.
                        If Not (installerPath.Chars(0) = """"c) Then
                            buyUrl = buyUrl & "[string 8310]" & urlParams
                        Else
                            ' The search starts at index 1 to skip the opening quote, and the text
                            ' between the quotes is cut down to a bare file name.
                            Dim closingQuote As Integer = installerPath.IndexOf(""""c, 1)
                            If closingQuote < 0 Then
                                buyUrl = buyUrl & "[string 8310]" & urlParams
                            Else
                                installerPath = IO.Path.GetFileName(installerPath.Substring(1, closingQuote - 1))
                                Dim hasCode As Boolean = False
                                If installerPath.Contains("[string 3972]") Then
                                    ' The segment starts at the first '-' and its length is the
                                    ' last '.' minus the last '-'. For "setup-ab12.exe" this gives
                                    ' "-ab12"; after the first two characters are dropped, "b12"
                                    ' is tested against codePattern.
                                    Dim code As String = installerPath.Substring(installerPath.IndexOf("-"c), Convert.ToInt32(installerPath.LastIndexOf("."c)) - Convert.ToInt32(installerPath.LastIndexOf("-"c)))
                                    If codePattern.Match(code.Trim().Substring(2, code.Trim().Length - 2).ToString()).Success Then
                                        hasCode = True
                                        promoParam = "[string 8316]" & code.Trim().Substring(2, code.Trim().Length - 2).ToString()
                                    End If
                                End If
                                ' A code is added only when the file name produced a candidate
                                ' that matched; every other path uses the same suffix as having no
                                ' installer.
                                If hasCode Then
                                    buyUrl = buyUrl & promoParam & "[string 8342]" & urlParams
                                Else
                                    buyUrl = buyUrl & "[string 8310]" & urlParams
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Only regKeys is closed here, after every registry read on this branch has finished.
            regKeys.CloseRootKey()
            result = buyUrl
        ElseIf IsR = CheckoutType.swreg Then
            ' The swreg URL uses VendorID twice, together with ProductBuyID, and ends with the
            ' same parameter string.
            result = "[string 8348]" & AppInfo.VendorID & "[string 8428]" & AppInfo.VendorID & "[string 3972]" & AppInfo.ProductBuyID & "[string 8438]" & urlParams
        ElseIf IsR = CheckoutType.shareit Then
        ElseIf IsR = CheckoutType.payproglobal Then
            result = "[string 8468]"
        Else
            result = Urls.Store
        End If
        Return result
    End Function
    ''' <summary>
    ''' AppInfo.LinkID is left unchanged when the registry value is empty or missing, because the
    ''' read defaults to "".
    ''' </summary>
    Private Shared Sub GetLinkIDForCheckout()
        Dim regKeys As New RegistryKeys("[string 4674]")
        Dim keyPath As String() = {"[string 7436]", AppInfo.CompanyName, "[string 198]", AppInfo.ProductName, "[string 8584]"}
        Dim linkid As String = regKeys.GetRegVal(String.Concat(keyPath), "[string 8612]", "")
        If Not String.IsNullOrEmpty(linkid) Then
            AppInfo.LinkID = linkid
        End If
    End Sub
End Class
End Namespace
