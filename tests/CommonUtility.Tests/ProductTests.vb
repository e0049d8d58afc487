Imports CommonUtility.ProjectInfoManger
Imports Microsoft.Win32

''' <summary>
''' AppInfo, Urls and BuyInfo hold static state, so Dispose clears LinkID to keep one test's value
''' out of the next test.
''' </summary>
Public Class ProductTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        AppInfo.LinkID = Nothing
    End Sub

    <Fact>
    Public Sub InitFillsTheProductTheVendorAndTheLinks()
        ' LinkID is cleared first so that Init derives its own value instead of keeping an old
        ' one.
        AppInfo.LinkID = Nothing
        AppInfo.Init(Companys.enumDomainsID.ixvitro, Products.AppNameEnum.VideoConverterUltimate, "en")

        Assert.Equal("Video Converter Ultimate", AppInfo.ProductName)
        Assert.Equal("5.2.3", AppInfo.Version)
        Assert.Equal("Vendor One", AppInfo.CompanyName)
        Assert.Equal("zalmelixUpdate", Urls.SerialNumberBlock)
        Assert.Equal("zalmelixUpdatevcu.xml", Urls.Update)
        Assert.Equal("zalmelixUrl/http://updates.example/product.xml", Urls.Product)
        Assert.Equal("[string 8468]6674", Urls.Purchase)
        ' The derived LinkID joins "Home", the same 6674 that ends the purchase link, the version
        ' 5.2.3 without its dots (523) and ixvitro.exampleone.
        Assert.Equal("Home-6674-523-ixvitro.exampleone", AppInfo.LinkID)
    End Sub

    <Fact>
    Public Sub TheSecondVendorKeepsAnEarlierLinkIDAndBuyLinksFollowTheCheckoutProvider()
        ' A LinkID that is set before Init is kept for this vendor and then appears in the buy
        ' links below.
        AppInfo.LinkID = "partner-7"
        AppInfo.Init(Companys.enumDomainsID.drabeto, Products.AppNameEnum.TotalVideoConverter, "en")
        Assert.Equal("partner-7", AppInfo.LinkID)
        Assert.Equal("drabeto.example", Companys.GetDomain)
        Assert.Equal("Software\Vendor Two\Total Video Converter", AppInfo.GetKeyPathReg)
        ' An HKCU key path built from the company name; the test creates it to plant a saved buy
        ' address.
        Dim savedKey = "[string 8054]" & AppInfo.CompanyName & "[string 198][string 8138]"

        Assert.StartsWith("[string 8162]vendor[string 3972]9316[string 8310][string 7970]partner-7[string 7430]", BuyInfo.getBuyNowUrl())
        Assert.StartsWith("[string 8348]vendor[string 8428]vendor[string 3972]9316[string 8438][string 7988]partner-7", BuyInfo.getBuyNowUrl(BuyInfo.CheckoutType.swreg))
        ' With fastspring the buy link is exactly Urls.Store, with no link parameters added.
        Assert.Equal(Urls.Store, BuyInfo.getBuyNowUrl(BuyInfo.CheckoutType.fastspring))
        Try
            Using key = Registry.CurrentUser.CreateSubKey(savedKey)
                key.SetValue("[string 8146]", "http://127.0.0.1/saved")
            End Using
            ' A saved address is returned as it is, without the link parameters.
            Assert.Equal("http://127.0.0.1/saved", BuyInfo.getBuyNowUrl())
        Finally
            ' Passing False means a key that is already gone does not throw.
            Registry.CurrentUser.DeleteSubKeyTree(savedKey, False)
        End Try
    End Sub

    <Fact>
    Public Sub ShareLogsAShareItCouldNotOpenAndNeverThrows()
        Dim appender As New log4net.Appender.MemoryAppender()
        ' The memory appender is attached to the root logger so that the test can read back the
        ' messages Share logs.
        log4net.Config.BasicConfigurator.Configure(appender)
        Try
            ' A name that is not a ShareDest number, and mail through MAPI (mapi32: Windows).
            Call New ShareTo("Facebook", Nothing, Nothing).Share("Video Converter Ultimate", "http://127.0.0.1/app")
            ' Email goes through MAPI, which fails away from Windows; that failure is expected to
            ' be logged too.
            Call New ShareTo("Email", Nothing, Nothing).Share("Video Converter Ultimate", "http://127.0.0.1/app")

            Dim messages = appender.GetEvents().Select(Function(e) e.RenderedMessage).ToList()
            ' Share is expected to log "Share via <name> error" and return, rather than throw.
            Assert.Contains(messages, Function(m) m.StartsWith("Share via Facebook error"))
            Assert.Contains(messages, Function(m) m.StartsWith("Share via Email error"))
        Finally
            ' Removing the appender keeps later tests from logging into it.
            CType(log4net.LogManager.GetRepository(), log4net.Repository.Hierarchy.Hierarchy).Root.RemoveAppender(appender)
        End Try
    End Sub

End Class
