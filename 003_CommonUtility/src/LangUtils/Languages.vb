' Converts between language display names and short codes, normalizes a stored display name, and
' picks a display name from the current thread culture. GetLanguageCode and LangCodeToName are
' near inverses. An unknown name yields the code "none", and "none" maps back to "中文(简体)", which
' is also the fallback in GetCorrectLangName and GetAutoLanguage. The module constructor creates
' the shared LangInfo list before any member is used, and Initilize hands loading to
' LangUtils.GetLangFiles.
Imports System.Threading

Namespace LangUtils
Public Module Languages
    Public Const DefaultLanguageName As String = "English"

    ''' <summary>
    ''' Created empty by the module constructor below, so it is not Nothing unless something
    ''' reassigns it.
    ''' </summary>
    Public LangInfo As List(Of LangInfo)


    Sub New()
        LangInfo = New List(Of LangInfo)
    End Sub


    Public Sub Initilize()
        ' Any exception from loading is swallowed, so a failed load leaves the module working with
        ' whatever LangInfo already holds.
        Try
            Dim lang As New LangUtils()
            lang.GetLangFiles("", True)
        Catch ex As Exception
        End Try
    End Sub


    Public Function GetCorrectLangName(ByVal langName As String) As String
        Dim matchedName As String
        Dim dicLangName As String()
        Dim index As Integer
        Dim differs, langFull As Boolean

        ' The one-space flag spelling that LangCodeToName returns for "es-mx" is rewritten to the
        ' two-space spelling, because only the latter is in the table below.
        langFull = langName = "🇲🇽 Español"

        If langFull Then langName = "🇲🇽  Español"

        dicLangName = New String() {"English", "Français", "中文(繁體)", "简体中文", "Deutsch", "中文(简体)", "简体中文 + English", "简体中文 + 繁體中文", "简体中文 + Français", "简体中文 + Deutsch", "简体中文 + Español", "简体中文 + Русский", "Español", "简体中文 + 日本語", "简体中文 + Português", _
       "🇲🇽  Español", "简体中文 + Srpski", "简体中文 + 한국어", "简体中文 + Italian", "简体中文 + Nederlands", "简体中文 + العربية"}

        ' This is a case-insensitive linear search, and on a hit the caller's own string is
        ' returned rather than the table entry, so "english" comes back as "english". Anything not
        ' found, including a spelling that differs only in spaces, becomes "中文(简体)".
        index = 0
        While True
            If index >= dicLangName.Length Then
                matchedName = "中文(简体)"
                Exit While
            End If
            differs = dicLangName(index).ToLower() <> langName.ToLower()
            If Not differs Then
                matchedName = langName
                Exit While
            End If
            index = index + 1
        End While

        Return matchedName
    End Function


    Public Function LangCodeToName(ByVal code As String) As String
        Dim retStr As String

        ' Both "" and any unlisted code give "", while "none" (what GetLanguageCode returns for an
        ' unknown name) gives "中文(简体)". Several codes map to combined entries rather than their
        ' own language, for example "pt-br" to "简体中文 + English".
        Select Case code
            Case ""
                retStr = ""
            Case "zh-BS"
                retStr = "简体中文 + 繁體中文"
            Case "tw"
                retStr = "简体中文 + Français"
            Case "ru"
                retStr = "简体中文 + Русский"
            Case "sr"
                retStr = "简体中文 + Srpski"
            Case "es-mx"
                retStr = "🇲🇽 Español"
            Case "ar"
                retStr = "简体中文 + العربية"
            Case "de" 'Germany
                retStr = "Deutsch"
            Case "es", "es,es-mx"
                retStr = "Español"
            Case "en", "nb", "no"
                retStr = "English"
            Case "fr"       'France
                retStr = "Français"
            Case "pt-br"
                retStr = "简体中文 + English"
            Case "ja"
                retStr = "简体中文 + 日本語"
            Case "ko", "nn"
                retStr = "简体中文 + 한국어"
            Case "it"
                retStr = "简体中文 + Italian"
            Case "pt"
                retStr = "简体中文 + Português"
            Case "zh-CN", "zh-Hans"    'ChineseSimplified
                retStr = "简体中文"
            Case "pt-pt"
                retStr = "简体中文 + Español"
            Case "zh-TW", "zh-Hant"
                retStr = "中文(繁體)"
            Case "pt-1", "nb-NO"
                retStr = "简体中文 + Deutsch"
            Case "none"
                retStr = "中文(简体)"
            Case "nl"
                retStr = "简体中文 + Nederlands"
            Case Else
                retStr = ""
        End Select

        Return retStr
    End Function

    Public Function GetLanguageCode(ByVal langName As String) As String
        Dim str As String

        Select Case langName
            Case "English"
                str = "en"
            Case "Français"
                str = "fr"
            Case "中文(繁體)"
                str = "zh-TW"
            Case "简体中文"
                str = "zh-CN"
            Case "Deutsch"
                str = "de"
            Case "简体中文 + English"
                str = "pt-br"
            Case "简体中文 + 繁體中文"
                str = "zh-BS"
            Case "简体中文 + Français"
                str = "tw"
            Case "简体中文 + Deutsch"
                str = "pt-1"
            Case "简体中文 + Español"
                str = "pt-pt"
            Case "简体中文 + Русский"
                str = "ru"
            Case "Español"
                str = "es"
            Case "简体中文 + 日本語"
                str = "ja"
            Case "简体中文 + Português"
                str = "pt"
            ' Both flag spellings are accepted, so the outputs of LangCodeToName("es-mx") and of
            ' GetCorrectLangName both map back to "es-mx".
            Case "🇲🇽 Español", "🇲🇽  Español"
                str = "es-mx"
            Case "简体中文 + Srpski"
                str = "sr"
            Case "简体中文 + 한국어"
                str = "ko"
            Case "简体中文 + Italian"
                str = "it"
            Case "简体中文 + Nederlands"
                str = "nl"
            Case "简体中文 + العربية"
                str = "ar"
            Case Else
                str = "none"
        End Select

        Return str
    End Function


    Public Function GetAutoLanguage() As String
        Dim langName, langCode As String

        langCode = Thread.CurrentThread.CurrentCulture.Name

        ' An empty culture name, as with the invariant culture, falls back to "中文(简体)".
        If String.IsNullOrEmpty(langCode) Then
            langName = "中文(简体)"
        Else
            ' Only the first two characters are looked up, so "fr-FR" becomes "fr" and then
            ' "Français", while "zh-CN" becomes "zh", which has no case and gives "". Longer codes
            ' such as "pt-br" or "es-mx" can never be reached from here.
            langName = LangCodeToName(langCode.Substring(0, 2))
        End If

        Return langName
    End Function

End Module
End Namespace
