Imports CommonUtility.ProjectInfoManger

Namespace ProjectInfoManger
Public Class Products

	Public Enum AppNameEnum
		NONE = 0
		VideoConverterUltimate = 1
		TotalVideoConverter = 2
		AVCHDConverter = 3
		k4Converter = 4
		MTSConverter = 5
		HDConverter = 6
		MXFConverter = 7
		AVDVideoConverter = 8
		PhonesVideoGo = 9
		ScreenCapturePro = 10
	End Enum

	''' <summary>
	''' A plain value type. GetProductInfo never sets IsFree, ProductType, RegistryName, VersionType
	''' or LinkID, so they keep their defaults.
	''' </summary>
	Public Structure ProductInfo
		Dim ProductName, CreateTime, Version As String
		Dim IsFree As Boolean
		Dim ProductBuyID As String
		Dim ProductType, RegistryName, VersionType As String
		Dim LinkID As String 'The menber from which website

		Dim ProductUrl, buynowFile, UpdateFile, ReleaseFile As String
	End Structure

	''' <summary>
	''' Shared by every caller and overwritten by each GetProductInfo call. Because ProductInfo is a
	''' structure, the value returned is a copy, so later calls do not change a result already
	''' returned.
	''' </summary>
	Public Shared pinfo As ProductInfo

	''' <summary>
	''' Identify is the executable's name without its folder, so "C:\apps\tool.exe" becomes
	''' "tool.exe". ID starts as NONE until a caller sets it.
	''' </summary>
	Public Sub New()
		Identify = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
		ID = AppNameEnum.NONE
	End Sub

	''' <summary>
	''' Builds nine KEY=value lines, each ending in CRLF, in a fixed order. The ID prints as its
	''' enum name, for example "PRODUCT_APPNAMEID=NONE", and a Nothing value prints as empty text.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sbd As New Text.StringBuilder
		sbd.Append(String.Format("PRODUCT_APPNAMEID={0}{1}", ID, vbCrLf))

		sbd.Append(String.Format("IDENTIFY_FILE={0}{1}", Identify, vbCrLf))

		sbd.Append(String.Format("PRODUCT_ID={0}{1}", Name, vbCrLf))

		sbd.Append(String.Format("STORE_URL={0}{1}", StoreUrl, vbCrLf))

		sbd.Append(String.Format("PRODUCT_CHECK_URL={0}{1}", ProductUrl, vbCrLf))

		sbd.Append(String.Format("FORUM_URL={0}{1}", ForumUrl, vbCrLf))

		sbd.Append(String.Format("HOME_URL={0}{1}", HomeUrl, vbCrLf))
		sbd.Append(String.Format("SUPPORT_URL={0}{1}", SupportUrl, vbCrLf))

		sbd.Append(String.Format("COMPANY_ID={0}{1}", CopyRight, vbCrLf))

		Return sbd.ToString
	End Function

	''' <summary>
	''' Shared, unlike the URL properties, so code can read it without creating an instance.
	''' ToString uses it for PRODUCT_ID.
	''' </summary>
	Public Shared ReadOnly Property Name() As String
		Get
			Return AppInfo.GetProductNameTitle
		End Get
	End Property

	''' <summary>
	''' This and the other URL properties hold no instance state and only return the matching Urls
	''' member.
	''' </summary>
	Public ReadOnly Property HomeUrl() As String
		Get
			Return Urls.HomePage
		End Get
	End Property

	Public ReadOnly Property FAQUrl() As String
		Get
			Return Urls.FAQ
		End Get
	End Property

	Public ReadOnly Property ForumUrl() As String
		Get
			Return Urls.Forum
		End Get
	End Property

	Public ReadOnly Property ProductUrl() As String
		Get
			Return Urls.Product
		End Get
	End Property

	Public ReadOnly Property StoreUrl() As String
		Get
			Return Urls.Store
		End Get
	End Property

	Public ReadOnly Property SupportUrl() As String
		Get
			Return Urls.Support
		End Get
	End Property

	Public ReadOnly Property CopyRight() As String
		Get
			Return Companys.CopyRight
		End Get
	End Property

	Public Property ID() As AppNameEnum
	Public Property Identify() As String

	Enum ProgramType
		Charge = 0
		Gifts = 1
		Giveaway = 2
		Free = 3
	End Enum

	''' <summary>
	''' Resetting pinfo first stops fields from an earlier call from carrying over. Only six IDs are
	''' matched. NONE, k4Converter, HDConverter, MXFConverter and PhonesVideoGo get a structure
	''' whose strings are all Nothing.
	''' </summary>
	Public Shared Function GetProductInfo(ByVal appID As AppNameEnum) As ProductInfo
		pinfo = New ProductInfo

		Select Case appID
			Case AppNameEnum.VideoConverterUltimate
				pinfo.ProductName = "Video Converter Ultimate"
				pinfo.ProductBuyID = "6674"
				pinfo.CreateTime = "20100101"
				pinfo.Version = "5.2.3"

				pinfo.UpdateFile = "vcu.xml"
				pinfo.ReleaseFile = "vcu_release.txt"

				pinfo.ProductUrl = "http://updates.example/product.xml"
				' In every matched case buynowFile is copied from ProductUrl, so the buy-now
				' lookup reads the same document as the product check.
				pinfo.buynowFile = pinfo.ProductUrl

			Case AppNameEnum.AVCHDConverter
				pinfo.ProductName = "AVCHD Converter"
				pinfo.ProductBuyID = "6672"
				pinfo.CreateTime = "20070901"
				pinfo.Version = "4.4.8"

				pinfo.UpdateFile = "avchdc.xml"
				pinfo.ReleaseFile = "avchdc_release.txt"

				pinfo.ProductUrl = "http://updates.example/avchdconverter.xml"
				pinfo.buynowFile = pinfo.ProductUrl

			Case AppNameEnum.TotalVideoConverter
				pinfo.ProductName = "Total Video Converter"
				pinfo.ProductBuyID = "9316"
				pinfo.CreateTime = "20070901"
				pinfo.Version = "4.8.7"

				pinfo.UpdateFile = "tvc.xml"
				pinfo.ReleaseFile = "tvc_release.txt"

				pinfo.ProductUrl = "http://updates.example/product.xml"
				pinfo.buynowFile = pinfo.ProductUrl

			Case AppNameEnum.MTSConverter
				pinfo.ProductName = "MTS Converter"
				pinfo.ProductBuyID = "6673"
				pinfo.CreateTime = "20070901"
				pinfo.Version = "4.1.5"

				pinfo.UpdateFile = "mtsc.xml"
				pinfo.ReleaseFile = "mtsc_release.txt"

				pinfo.ProductUrl = "http://updates.example/mtsconverter.xml"
				pinfo.buynowFile = pinfo.ProductUrl

			Case AppNameEnum.AVDVideoConverter
				pinfo.ProductName = "AVD Video Converter"
				pinfo.ProductBuyID = "6674"
				pinfo.CreateTime = "20080201"
				pinfo.Version = "5.2.3"

				pinfo.UpdateFile = "avdc.xml"
				pinfo.ReleaseFile = "avdc_release.txt"

				pinfo.ProductUrl = "http://updates.example/avd_video_converter.xml"
				pinfo.buynowFile = pinfo.ProductUrl

			Case AppNameEnum.ScreenCapturePro
				pinfo.ProductName = "Screen Capture Pro"
				pinfo.ProductBuyID = ""
				pinfo.CreateTime = "20080201"
				pinfo.Version = "1.0.4.10000"

				pinfo.UpdateFile = "screencapturepro.xml"
				pinfo.ReleaseFile = "screencapturepro.txt"

				pinfo.ProductUrl = "http://updates.example/capture_products.xml"
				pinfo.buynowFile = pinfo.ProductUrl

			' Unmatched IDs fall through here and leave every field at its default.
			Case Else
		End Select
		Return pinfo
	End Function
End Class
End Namespace
