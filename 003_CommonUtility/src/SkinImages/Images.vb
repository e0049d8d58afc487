' Defines a read-only contract through which callers fetch skin images without knowing how they
' are produced. An implementing class must supply every property, since an interface leaves none
' optional. The members fall into three groups: message-box pictures, social-network button
' images, and language images. Callers only read them; nothing here can replace an image.
Namespace SkinImages
    Public Interface Images

#Region "Messagebox"
        ''' <summary>
        ''' Six message-box images; pop_activate and pop_activateNo are separate members, so each
        ''' needs its own getter.
        ''' </summary>
        ReadOnly Property pop_registered As Image

        ReadOnly Property pop_trial As Image

        ReadOnly Property pop_invalid As Image

        ReadOnly Property pop_right As Image

        ReadOnly Property pop_activate As Image

        ReadOnly Property pop_activateNo As Image
#End Region

#Region "SNS"
        ''' <summary>
        ''' Each of the eleven services has exactly one Normal and one Hover image; the order within
        ''' a pair varies, which does not matter because interface members are bound by name.
        ''' </summary>
        ReadOnly Property FacebookNormal As Image

        ReadOnly Property FacebookHover As Image

        ReadOnly Property TwitterHover As Image

        ReadOnly Property TwitterNormal As Image

        ReadOnly Property GooglePlusNormal As Image

        ReadOnly Property GooglePlusHover As Image

        ReadOnly Property LinkedInHover As Image

        ReadOnly Property LinkedInNormal As Image

        ReadOnly Property MailHover As Image

        ReadOnly Property MailNormal As Image

        ReadOnly Property DoubanHover As Image

        ReadOnly Property DoubanNormal As Image

        ReadOnly Property QQHover As Image

        ReadOnly Property QQNormal As Image

        ReadOnly Property QZoneHover As Image

        ReadOnly Property QZoneNormal As Image

        ReadOnly Property SinaWeiboHover As Image

        ReadOnly Property SinaWeiboNormal As Image

        ReadOnly Property TencentWeiboHover As Image

        ReadOnly Property TencentWeiboNormal As Image

        ReadOnly Property YouTubeHover As Image

        ReadOnly Property YouTubeNormal As Image
#End Region

#Region "语言包"
        ''' <summary>
        ''' Twenty-five language images; LangHungarian and LangMagyar are distinct members, so an
        ''' implementer must supply both.
        ''' </summary>
        ReadOnly Property LangArabic As Image

        ReadOnly Property LangChineseSimplified As Image

        ReadOnly Property LangChineseTraditional As Image

        ReadOnly Property LangCzech As Image

        ReadOnly Property LangDutch As Image

        ReadOnly Property LangDanish As Image

        ReadOnly Property LangEnglish As Image

        ReadOnly Property LangFrench As Image

        ReadOnly Property LangFinnish As Image

        ReadOnly Property LangGerman As Image

        ReadOnly Property LangGreek As Image

        ReadOnly Property LangHungarian As Image

        ReadOnly Property LangIndonesian As Image

        ReadOnly Property LangItalian As Image

        ReadOnly Property LangJapanese As Image

        ReadOnly Property LangMagyar As Image

        ReadOnly Property LangNorwegian As Image

        ReadOnly Property LangPolish As Image

        ReadOnly Property LangPortuguese As Image

        ReadOnly Property LangPortugueseBrazil As Image

        ReadOnly Property LangRussian As Image

        ReadOnly Property LangSlovenian As Image

        ReadOnly Property LangSpanish As Image

        ReadOnly Property LangSwedish As Image

        ReadOnly Property LangTurkish As Image
#End Region
    End Interface
End Namespace
