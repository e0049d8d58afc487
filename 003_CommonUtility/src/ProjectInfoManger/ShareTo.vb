' Represents one sharing target with a name and two icons, and sends an app's name and link to it.
' Share reads the instance's Name. The literal "Email" routes to SendEmail. Any other value is
' converted with CInt to a ShareDest and passed to GetShareUrl, and the formatted result is opened
' through FileManager.OpenWebUrl. ShareDestName turns the same numeric id text back into a display
' name. Any exception inside Share, including one from a non-numeric Name, is caught and logged
' rather than raised to the caller.
Namespace ProjectInfoManger
Public Class ShareTo
    ''' <summary>
    ''' One logger is shared by every instance; Share errors and failed mail return codes are
    ''' written here.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger("ShareTo")

    ''' <summary>
    ''' The integer values are the ids that Share parses from Name and that ShareDestName compares
    ''' as text, so renumbering a member changes which stored names map to it.
    ''' </summary>
    Public Enum ShareDest
        None = 0
        Facebook = 1
        Twitter = 2
        GooglePlus = 3
        Tumblr = 4
        Myspace = 5
        StumbleUpon = 6
        LinkedIn = 7
        Pinterest = 8
        Digg = 9
        Bebo = 10
        Douban = 11
        SinaWeibo = 12
        QZone = 13
        TencentWeibo = 14
        QQ = 15
        YouTube = 16
        Cloud = 17
        Email = 18
    End Enum

    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until assigned.
    ''' </summary>
    Public Property Desc As String
    Public Property Icon As Image
    Public Property Name As String
    Public Property SelectedIcon As Image


    ''' <summary>
    ''' Name is expected to be either "Email" or the numeric value of a ShareDest, such as "2" for
    ''' Twitter; the constructor stores it without checking.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal icon As Image, ByVal selectedIcon As Image)
        Me.Name = name
        Me.Icon = icon
        Me.SelectedIcon = selectedIcon
    End Sub

    ''' <summary>
    ''' Builds the share link for one destination by formatting a per-destination template with
    ''' appUrl, and for some destinations with appName as well.
    ''' </summary>
    Private Shared Function GetShareUrl(ByVal dest As ShareDest, ByVal appName As String, ByVal appUrl As String) As String

        Dim result As String

        Dim FacebookOption As Boolean = (dest = ShareDest.Facebook)

        Dim twitterOption As Boolean = (dest = ShareDest.Twitter)

        Dim gooleplusOption As Boolean = (dest = ShareDest.GooglePlus)

        Dim tumblrOption As Boolean = (dest = ShareDest.Tumblr)

        Dim myspaceOption As Boolean = (dest = ShareDest.Myspace)

        Dim stumbleuponOption As Boolean = (dest = ShareDest.StumbleUpon)

        Dim linkdinOption As Boolean = (dest = ShareDest.LinkedIn)

        Dim pinterestOption As Boolean = (dest = ShareDest.Pinterest)

        Dim diggOption As Boolean = (dest = ShareDest.Digg)

        Dim beboOption As Boolean = (dest = ShareDest.Bebo)

        Dim doubanOption As Boolean = (dest = ShareDest.Douban)

        Dim weiboOption As Boolean = (dest = ShareDest.SinaWeibo)

        Dim qzoneOption As Boolean = (dest = ShareDest.QZone)

        Dim tencentweiboOption As Boolean = (dest = ShareDest.TencentWeibo)

        Dim qqOption As Boolean = (dest = ShareDest.QQ)

        Dim youtubeOption As Boolean = (dest = ShareDest.YouTube)

        Dim noneOption As Boolean = (dest = ShareDest.None)

        ' Select Case True runs the first Case whose flag is True. Each flag compares dest to a
        ' different member, so at most one can match. Cloud and Email match no flag and reach Case
        ' Else.
        Select Case True

            Case FacebookOption
                result = String.Format("", appUrl)

            Case twitterOption
                result = String.Format("", appUrl, appName)

            Case gooleplusOption
                result = String.Format("", appUrl)

            Case tumblrOption
                result = String.Format("", appUrl)

            Case myspaceOption
                result = String.Format("", appUrl, appName)

            Case stumbleuponOption
                result = String.Format("", appUrl, appName)

            Case linkdinOption
                result = String.Format("", appUrl, appName)

            Case pinterestOption
                result = String.Format("", appUrl)

            Case diggOption
                result = String.Format("", appUrl, appName)

            Case beboOption
                result = String.Format("", appUrl, appName)

            Case doubanOption
                result = String.Format("", appUrl, appName)

            Case weiboOption
                result = String.Format("", appUrl, appName)

            Case qzoneOption
                result = String.Format("", appUrl, appName)

            Case tencentweiboOption
                result = String.Format("", appUrl, appName)

            Case qqOption
                result = String.Format("", appUrl, appName)

            Case youtubeOption
                result = ""

            Case noneOption
                result = ""

            Case Else

        End Select

        Return result
    End Function


    Public Sub Share(ByVal appName As String, ByVal appUrl As String)
        Try
            ' This check runs before any conversion because "Email" cannot pass through CInt.
            Dim isEmailClient As Boolean = Name = $"Email"
            If Not isEmailClient Then
                ' CInt on a non-numeric Name throws, and the Catch below logs it. For a Name of
                ' "3", the destination is GooglePlus.
                FileManager.OpenWebUrl(GetShareUrl(CType(CInt(Name), ShareDest), appName, appUrl))
            Else
                ' No receiver address is supplied here, so only appName carries information into
                ' the mail popup.
                SendEmail(String.Empty, appName)
            End If
        Catch ex As Exception
            log.ErrorFormat("Share via {0} error {1}", Name, ex.Message)
        End Try
    End Sub
  

    Private Shared Sub SendEmail(ByVal receiverAddress As String, ByVal appName As String)

        Dim ReturnValue As Integer = (New MAPI).SendMailPopup(receiverAddress, appName)
        ' Return values 0 and 1 both count as success; only codes above 1 are logged.
        Dim isFailed As Boolean = ReturnValue > 1
        If isFailed Then
            log.Warn("Share to email error with code :" & ReturnValue.ToString)
        End If
    End Sub
     
    ''' <summary>
    ''' Maps an id string to a display name. CStr on an enum member yields its number, so "12"
    ''' returns "Sina Weibo". None, Cloud and any unmatched text all return an empty string. The
    ''' result is always a String despite the Object return type.
    ''' </summary>
    Public Function ShareDestName(ByVal ShareID As String) As Object
        Dim ShareName As Object
        Dim sID As String = ShareID
        If sID = CStr(ShareDest.None) Then

            ShareName = ""
        ElseIf sID = CStr(ShareDest.Facebook) Then

            ShareName = "Facebook"
        ElseIf sID = CStr(ShareDest.Twitter) Then

            ShareName = "Twitter"

        ElseIf sID = CStr(ShareDest.GooglePlus) Then

            ShareName = "GooglePlus"
        ElseIf sID = CStr(ShareDest.Tumblr) Then

            ShareName = "Tumblr"

        ElseIf sID = CStr(ShareDest.Myspace) Then

            ShareName = "Myspace"

        ElseIf sID = CStr(ShareDest.StumbleUpon) Then

            ShareName = "StumbleUpon"

        ElseIf sID = CStr(ShareDest.LinkedIn) Then

            ShareName = "LinkedIn"

        ElseIf sID = CStr(ShareDest.Pinterest) Then

            ShareName = "Pinterest"

        ElseIf sID = CStr(ShareDest.Digg) Then

            ShareName = "Digg"

        ElseIf sID = CStr(ShareDest.Bebo) Then

            ShareName = "Bebo"
        ElseIf sID = CStr(ShareDest.Douban) Then

            ShareName = "Douban"
        ElseIf sID = CStr(ShareDest.SinaWeibo) Then

            ShareName = "Sina Weibo"

        ElseIf sID = CStr(ShareDest.QZone) Then

            ShareName = "QZone"

        ElseIf sID = CStr(ShareDest.TencentWeibo) Then

            ShareName = "Tencent Weibo"

        ElseIf sID = CStr(ShareDest.QQ) Then

            ShareName = "QQ"

        ElseIf sID = CStr(ShareDest.YouTube) Then

            ShareName = "YouTube"

        ElseIf sID = CStr(ShareDest.Cloud) Then

            ShareName = ""

        ElseIf sID = CStr(ShareDest.Email) Then

            ShareName = $"Email"

        Else

            ShareName = ""
        End If
        Return ShareName
    End Function


End Class

End Namespace
