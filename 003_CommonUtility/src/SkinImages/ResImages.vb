' Supplies the skin's pictures from the assembly's embedded resources through the Images
' interface, so callers can ask for social-link icons, language flags and popup pictures without
' touching My.Resources themselves. Every property is a read-only getter that forwards straight to
' one generated My.Resources member. There are no fields, caches or constructor logic, so the
' properties can be read in any order and any number of times. Three language properties return
' Nothing instead of a resource, so callers have to handle a missing image.
Imports CommonUtility.SkinImages
Imports System.Drawing

Namespace SkinImages

    ''' <summary>
    ''' Code that depends on the Images interface rather than on this class never sees the resource
    ''' names. Every member Images declares must have a property here marked with a matching
    ''' Implements clause, or the class will not compile.
    ''' </summary>
    Public Class ResImages
        Implements Images

        ''' <summary>
        ''' The social entries come in Normal and Hover pairs that differ only in which resource
        ''' they read. A caller that swaps between the two needs both resources to exist.
        ''' </summary>
        Public ReadOnly Property FacebookNormal() As Image Implements Images.FacebookNormal
            Get
                ' The getter reads My.Resources on every call and stores nothing, so this class
                ' holds no image between reads. Any lifetime or disposal of the returned Image is
                ' left to the caller and the generated resource code.
                Return My.Resources.facebook_normal
            End Get
        End Property

        Public ReadOnly Property FacebookHover() As Image Implements Images.FacebookHover
            Get
                Return My.Resources.facebook_hover
            End Get
        End Property

        Public ReadOnly Property TwitterNormal() As Image Implements Images.TwitterNormal
            Get
                Return My.Resources.twitter_normal
            End Get
        End Property

        Public ReadOnly Property TwitterHover() As Image Implements Images.TwitterHover
            Get
                Return My.Resources.twitter_hover
            End Get
        End Property

        Public ReadOnly Property GooglePlusNormal() As Image Implements Images.GooglePlusNormal
            Get
                Return My.Resources.google_plus_normal
            End Get
        End Property

        Public ReadOnly Property GooglePlusHover() As Image Implements Images.GooglePlusHover
            Get
                Return My.Resources.google_plus_hover
            End Get
        End Property

        Public ReadOnly Property LinkedInNormal() As Image Implements Images.LinkedInNormal
            Get
                Return My.Resources.linkedin_normal
            End Get
        End Property

        Public ReadOnly Property LinkedInHover() As Image Implements Images.LinkedInHover
            Get
                Return My.Resources.linkedin_hover
            End Get
        End Property

        Public ReadOnly Property MailNormal() As Image Implements Images.MailNormal
            Get
                Return My.Resources.mail_normal
            End Get
        End Property

        Public ReadOnly Property MailHover() As Image Implements Images.MailHover
            Get
                Return My.Resources.mail_hover
            End Get
        End Property

        Public ReadOnly Property YouTubeNormal() As Image Implements Images.YouTubeNormal
            Get
                Return My.Resources.youtube_normal
            End Get
        End Property

        Public ReadOnly Property YouTubeHover() As Image Implements Images.YouTubeHover
            Get
                Return My.Resources.youtube_hover
            End Get
        End Property

        Public ReadOnly Property DoubanNormal() As Image Implements Images.DoubanNormal
            Get
                Return My.Resources.douban_normal
            End Get
        End Property

        Public ReadOnly Property DoubanHover() As Image Implements Images.DoubanHover
            Get
                Return My.Resources.douban_hover
            End Get
        End Property

        ''' <summary>
        ''' The property names here are used as they stand, and each one reads the resource of the
        ''' same spelling in lower case.
        ''' </summary>
        Public ReadOnly Property QQNormal() As Image Implements Images.QQNormal
            Get
                Return My.Resources.qq_normal
            End Get
        End Property

        Public ReadOnly Property QQHover() As Image Implements Images.QQHover
            Get
                Return My.Resources.qq_hover
            End Get
        End Property

        Public ReadOnly Property QZoneNormal() As Image Implements Images.QZoneNormal
            Get
                Return My.Resources.qzone_normal
            End Get
        End Property

        Public ReadOnly Property QZoneHover() As Image Implements Images.QZoneHover
            Get
                Return My.Resources.qzone_hover
            End Get
        End Property

        ''' <summary>
        ''' Where a property name has two words, the resource name joins them with underscores. For
        ''' example, SinaWeiboNormal reads sina_weibo_normal.
        ''' </summary>
        Public ReadOnly Property SinaWeiboNormal() As Image Implements Images.SinaWeiboNormal
            Get
                Return My.Resources.sina_weibo_normal
            End Get
        End Property

        Public ReadOnly Property SinaWeiboHover() As Image Implements Images.SinaWeiboHover
            Get
                Return My.Resources.sina_weibo_hover
            End Get
        End Property

        Public ReadOnly Property TencentWeiboNormal() As Image Implements Images.TencentWeiboNormal
            Get
                Return My.Resources.tencent_weibo_normal
            End Get
        End Property

        Public ReadOnly Property TencentWeiboHover() As Image Implements Images.TencentWeiboHover
            Get
                Return My.Resources.tencent_weibo_hover
            End Get
        End Property

        ''' <summary>
        ''' The flag resources do not follow one naming scheme. Some are short codes such as zh or
        ''' cz, and others are whole words such as Arabic, Greek or Turkey. When adding a language,
        ''' copy the exact member name generated in My.Resources rather than deriving it from the
        ''' property name.
        ''' </summary>
        Public ReadOnly Property LangArabic() As Image Implements Images.LangArabic
            Get
                Return My.Resources.Arabic
            End Get
        End Property

        Public ReadOnly Property LangChineseSimplified() As Image Implements Images.LangChineseSimplified
            Get
                Return My.Resources.zh
            End Get
        End Property

        Public ReadOnly Property LangChineseTraditional() As Image Implements Images.LangChineseTraditional
            Get
                Return My.Resources.tw
            End Get
        End Property

        Public ReadOnly Property LangCzech() As Image Implements Images.LangCzech
            Get
                Return My.Resources.cz
            End Get
        End Property

        Public ReadOnly Property LangDanish() As Image Implements Images.LangDanish
            Get
                Return My.Resources.da
            End Get
        End Property

        Public ReadOnly Property LangDutch() As Image Implements Images.LangDutch
            Get
                Return My.Resources.nl
            End Get
        End Property

        Public ReadOnly Property LangEnglish() As Image Implements Images.LangEnglish
            Get
                Return My.Resources.en
            End Get
        End Property

        Public ReadOnly Property LangFinnish() As Image Implements Images.LangFinnish
            Get
                Return My.Resources.fi
            End Get
        End Property

        Public ReadOnly Property LangFrench() As Image Implements Images.LangFrench
            Get
                Return My.Resources.fr
            End Get
        End Property

        Public ReadOnly Property LangGerman() As Image Implements Images.LangGerman
            Get
                Return My.Resources.de
            End Get
        End Property

        Public ReadOnly Property LangGreek() As Image Implements Images.LangGreek
            Get
                Return My.Resources.Greek
            End Get
        End Property

        ''' <summary>
        ''' This property reads the Hungary resource, while LangMagyar further down returns Nothing.
        ''' The two are separate interface members with different results.
        ''' </summary>
        Public ReadOnly Property LangHungarian() As Image Implements Images.LangHungarian
            Get
                Return My.Resources.Hungary
            End Get
        End Property

        Public ReadOnly Property LangIndonesian() As Image Implements Images.LangIndonesian
            Get
                ' No resource is read here, so the result is always Nothing. A caller passing it
                ' to Graphics.DrawImage would get an ArgumentNullException, while assigning it to
                ' a PictureBox.Image simply shows no picture. Test for Nothing before drawing.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LangItalian() As Image Implements Images.LangItalian
            Get
                Return My.Resources.it
            End Get
        End Property

        Public ReadOnly Property LangJapanese() As Image Implements Images.LangJapanese
            Get
                Return My.Resources.jp
            End Get
        End Property

        Public ReadOnly Property LangMagyar() As Image Implements Images.LangMagyar
            Get
                ' This also returns Nothing unconditionally, so the same check applies. A caller
                ' that falls back to LangHungarian gets the Hungary resource instead.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LangNorwegian() As Image Implements Images.LangNorwegian
            Get
                Return My.Resources.no
            End Get
        End Property

        Public ReadOnly Property LangPolish() As Image Implements Images.LangPolish
            Get
                Return My.Resources.pl
            End Get
        End Property

        Public ReadOnly Property LangPortuguese() As Image Implements Images.LangPortuguese
            Get
                ' LangPortuguese reads pt, while LangPortugueseBrazil below reads Portugal. They
                ' are two distinct resources, so changing one flag does not change the other.
                Return My.Resources.pt
            End Get
        End Property

        Public ReadOnly Property LangPortugueseBrazil() As Image Implements Images.LangPortugueseBrazil
            Get
                Return My.Resources.Portugal
            End Get
        End Property

        Public ReadOnly Property LangRussian() As Image Implements Images.LangRussian
            Get
                ' This is the third language getter that returns Nothing. A loop that draws every
                ' flag must skip this entry as well as Indonesian and Magyar.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LangSlovenian() As Image Implements Images.LangSlovenian
            Get
                Return My.Resources.sl
            End Get
        End Property

        Public ReadOnly Property LangSpanish() As Image Implements Images.LangSpanish
            Get
                Return My.Resources.es
            End Get
        End Property

        Public ReadOnly Property LangSwedish() As Image Implements Images.LangSwedish
            Get
                Return My.Resources.sv
            End Get
        End Property

        Public ReadOnly Property LangTurkish() As Image Implements Images.LangTurkish
            Get
                Return My.Resources.Turkey
            End Get
        End Property

        ''' <summary>
        ''' From here on, each property name is identical to the resource member it reads, including
        ''' the pop_ prefix and the lower-case start. That is unlike the language section, where
        ''' names differ.
        ''' </summary>
        Public ReadOnly Property pop_registered() As Image Implements Images.pop_registered
            Get
                Return My.Resources.pop_registered
            End Get
        End Property

        Public ReadOnly Property pop_trial() As Image Implements Images.pop_trial
            Get
                Return My.Resources.pop_trial
            End Get
        End Property

        Public ReadOnly Property pop_invalid() As Image Implements Images.pop_invalid
            Get
                Return My.Resources.pop_invalid
            End Get
        End Property

        Public ReadOnly Property pop_right() As Image Implements Images.pop_right
            Get
                Return My.Resources.pop_right
            End Get
        End Property

        Public ReadOnly Property pop_activate() As Image Implements Images.pop_activate
            Get
                Return My.Resources.pop_activate
            End Get
        End Property

        ''' <summary>
        ''' The last member of the interface is pop_activateNo, which reads the resource of the same
        ''' name. Adding a picture to Images means adding a getter below this one in the same
        ''' pattern.
        ''' </summary>
        Public ReadOnly Property pop_activateNo() As Image Implements Images.pop_activateNo
            Get
                Return My.Resources.pop_activateNo
            End Get
        End Property

    End Class


End Namespace
