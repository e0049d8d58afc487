Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CommonUtility.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Message6002() As String
            Get
                Return ResourceManager.GetString("Message6002", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SizeHelper_File_Size_Giga_Byte() As String
            Get
                Return ResourceManager.GetString("SizeHelper_File_Size_Giga_Byte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SizeHelper_File_Size_Mega_Byte() As String
            Get
                Return ResourceManager.GetString("SizeHelper_File_Size_Mega_Byte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SizeHelper_File_Size_Kilo_Byte() As String
            Get
                Return ResourceManager.GetString("SizeHelper_File_Size_Kilo_Byte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SizeHelper_File_Size_Byte() As String
            Get
                Return ResourceManager.GetString("SizeHelper_File_Size_Byte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileSize_GB() As String
            Get
                Return ResourceManager.GetString("FileSize_GB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileSize_MB() As String
            Get
                Return ResourceManager.GetString("FileSize_MB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileSize_KB() As String
            Get
                Return ResourceManager.GetString("FileSize_KB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property facebook_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("facebook_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property facebook_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("facebook_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property twitter_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("twitter_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property twitter_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("twitter_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property google_plus_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("google_plus_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property google_plus_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("google_plus_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkedin_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("linkedin_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property linkedin_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("linkedin_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mail_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mail_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mail_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mail_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property youtube_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("youtube_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property youtube_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("youtube_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property douban_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("douban_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property douban_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("douban_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qq_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qq_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qq_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qq_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qzone_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qzone_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qzone_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("qzone_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sina_weibo_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sina_weibo_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sina_weibo_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sina_weibo_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tencent_weibo_normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tencent_weibo_normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tencent_weibo_hover() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tencent_weibo_hover", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arabic() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arabic", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tw() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tw", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cz() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cz", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property da() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("da", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nl() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nl", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property en() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("en", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fi() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fi", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fr() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fr", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property de() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("de", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Greek() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Greek", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Hungary() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Hungary", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property it() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("it", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property jp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("jp", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property no() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("no", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pl() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pl", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pt() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pt", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Portugal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Portugal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sl() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sl", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property es() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("es", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sv() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sv", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Turkey() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Turkey", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_registered() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_registered", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_trial() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_trial", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_invalid() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_invalid", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_right", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_activate() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_activate", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pop_activateNo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pop_activateNo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
