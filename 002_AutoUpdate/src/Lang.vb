' Loads one language's strings from an embedded XML resource into a shared hashtable, which
' GetLang then reads by key. Load must run first; before that, or for an unknown key, GetLang
' returns the caller's default.
Imports System.Xml

Public Class Lang

    ''' <summary>
    ''' 语言配置存放区
    ''' </summary>
    Public Shared Property LangHashTable As Hashtable

    ''' <summary>
    ''' 获取语言配置
    ''' </summary>
    ''' <param name="key">Key</param>
    ''' <param name="defaultValue">默认值</param>
    ''' <returns>配置内容</returns>
    Public Shared Function GetLang(key As String, Optional defaultValue As String = "") As String
        Try
            ' Checking for Nothing lets calls made before Load fall through to the default instead
            ' of failing.
            If LangHashTable IsNot Nothing AndAlso LangHashTable.ContainsKey(key) Then
                Return LangHashTable(key)
            End If
        Catch ex As Exception
        End Try
        Return defaultValue
    End Function

    ''' <summary>
    ''' 加载语言配置
    ''' </summary>
    ''' <param name="LangName">配置名称</param>
    Public Shared Sub Load(LangName As String)

        Dim ins As IO.Stream = Nothing

        ins = Utils.GetResource(LangName + ".xml")

        If ins Is Nothing Then
            ' When the requested language has no resource, the zh-CN resource is used instead.
            ins = Utils.GetResource("zh-CN.xml")
        End If

        ' The table is replaced before parsing, so a parse that throws leaves it empty and lookups
        ' return defaults.
        LangHashTable = New Hashtable

        Dim XMLDoc As New XmlDocument()
        ' With no resolver, external entities and DTD references are not fetched.
        XMLDoc.XmlResolver = Nothing
        XMLDoc.Load(ins)

        Dim NStatics As XmlNodeList = XMLDoc.SelectNodes("resources/statics/static")

        For Each NStatic As XmlNode In NStatics
            Dim Key As String = NStatic.Attributes("key").InnerText.Trim()
            Dim Value As String = NStatic.InnerText.Trim()
            ' The first entry for a key wins, so if two entries share the key "title", the second
            ' is ignored.
            If Not LangHashTable.ContainsKey(Key) Then
                LangHashTable.Add(Key, Value)
            End If
        Next

    End Sub

End Class
