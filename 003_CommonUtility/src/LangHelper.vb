' Loads per-language JSON files from a Language folder beside the application, keeps the parsed
' object in module state, and looks up strings under its LANGUAGE section. ChangedLanguage records
' the new LangInfo, loads the file and raises LanguageChanged so listeners can refresh. GetLang
' reads whatever Load last parsed and falls back to a default that the caller supplies.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports log4net
Imports Newtonsoft.Json.Linq
Imports CommonUtility.LangUtils

''' <summary>
''' 语言相关
''' </summary>
Public Module LangHelper

    Public Delegate Sub LangChangedEventHandler()

    Public Event LanguageChanged As LangChangedEventHandler
    Private Log As ILog = LogManager.GetLogger(GetType(LangHelper))

    Public lang As String

    Private ReadOnly LangDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Language")

    Private CurrentLang As String

    ''' <summary>
    ''' 当前使用的语言数据
    ''' </summary>
    Private _lang As JObject

    Public Property CurLangInfo As LangInfo

    ''' <summary>
    ''' 加载语言数据
    ''' </summary>
    ''' <param name="lang"></param>
    Public Sub Load(Optional ByVal lang As String = "English")
        If String.IsNullOrEmpty(lang) Then
            lang = "English"
        End If
        CurrentLang = LangDir & "\" & lang & ".json"
        ' If the file is missing, the previously loaded data is kept, so the language name and
        ' LangData can then refer to different languages.
        If File.Exists(CurrentLang) Then
            _lang = Nothing
            _lang = JObject.Parse(File.ReadAllText(CurrentLang))
        End If
    End Sub

    ''' <summary>
    ''' 获取语系数据
    ''' </summary>
    Public ReadOnly Property LangData() As JObject
        Get
            Return _lang
        End Get
    End Property

    ''' <summary>
    ''' 更改当前语言
    ''' </summary>
    ''' <param name="info"></param>
    Public Sub ChangedLanguage(ByVal info As LangInfo)
        ' Null info is ignored, and so is a request for the current language, compared by
        ' LanguageName, so LanguageChanged is raised only when the language really changes.
        If Not (info Is Nothing OrElse (CurLangInfo IsNot Nothing AndAlso CurLangInfo.LanguageName = info.LanguageName)) Then
            Try
                ' These are set before Load, so if parsing throws they hold the new language
                ' while LangData is left empty, and no event is raised.
                CurLangInfo = info
                lang = info.LanguageName
                Load(lang)
                RaiseEvent LanguageChanged()
            Catch ex As Exception
                Log.ErrorFormat("更新语系异常 {0} -> {1}", info.LanguageName, ex.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' 获取语系内容
    ''' </summary>
    ''' <param name="Title"></param>
    ''' <returns></returns>
    Public Function GetLang(Title As String, Optional OrigName As String = "") As String
        Try
            If Not LangData Is Nothing Then
                ' A missing LANGUAGE section or Title key yields Nothing, and the chained indexer
                ' or ToString then throws. The empty Catch below swallows this, so control falls
                ' through to OrigName.
                Dim lang = LangData("LANGUAGE")(Title).ToString()
                If Not String.IsNullOrEmpty(lang) Then
                    Return lang
                End If
            End If
        Catch ex As Exception
        End Try
        If Not String.IsNullOrEmpty(OrigName) Then
            Return OrigName
        End If
        ' With no translation and no OrigName, for example GetLang("OK") when the key is absent,
        ' the caller gets Nothing rather than an empty string.
        Return Nothing
    End Function
End Module
