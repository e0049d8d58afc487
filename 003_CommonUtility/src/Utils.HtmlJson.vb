' Helpers on the shared Utils partial class that build a timestamp string for file names, format a
' file's version, pull a meta value or the title out of HTML text, build an Accept-Language value
' from the installed UI culture, load an image from disk, and read values from Newtonsoft JSON
' objects. Most helpers catch their own exceptions, pass them to LogException, which writes to one
' log4net logger held by the class, and then return a fallback such as an empty string or Nothing.
' The key-path readers go down one JObject level per key and stop early when the current node is
' not a JObject.
Imports System.IO
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Management
Imports CommonUtility.JsonHelper
Imports System.Security
Imports [Shared] = CommonUtility.Utils

Partial Public Class Utils

    ''' <summary>
    ''' Parts are not zero-padded, so hour 9, minute 5 and second 7 become "957". Separator appears
    ''' only at the start and, when milliseconds are included, before the milliseconds.
    ''' </summary>
    Public Shared Function GetFilenameFromTime(ByVal IncludeMilliseconds As Boolean,
                                               Optional ByVal Separator As String = "-") As String

        Dim Ret As String
        Dim Formats As Object() = {Separator, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
        ' Now is read once so every part comes from the same instant.
        Dim _now = Date.Now()

        Formats(1) = _now.Year
        Formats(2) = _now.Month
        Formats(3) = _now.Day
        Formats(4) = _now.Hour
        Formats(5) = _now.Minute
        Formats(6) = _now.Second

        Ret = String.Format("{0}{1}{2}{3}{4}{5}{6}", Formats)

        If IncludeMilliseconds Then
            Ret = Ret & Separator & _now.Millisecond
        End If

        Return Ret

    End Function

    ''' <summary>
    ''' Returns "" when the file does not exist or reading its version info throws.
    ''' </summary>
    Public Shared Function GetFileVersion(ByVal Filename As String) As String
        Dim Ret As String

        Ret = ""

        Try

            If File.Exists(Filename) Then

                Dim FileVersionInfo As System.Diagnostics.FileVersionInfo

                FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Filename)

                If Not FileVersionInfo Is Nothing Then

                    Ret = String.Format("v. {0}.{1}.{2}",
                                        FileVersionInfo.FileMajorPart,
                                        FileVersionInfo.FileMinorPart,
                                        FileVersionInfo.FileBuildPart)

                    If FileVersionInfo.FilePrivatePart > 0 Then

                        Ret = String.Format("v. {0}.{1}.{2}; RELEASE {3}",
                                            FileVersionInfo.FileMajorPart,
                                            FileVersionInfo.FileMinorPart,
                                            FileVersionInfo.FileBuildPart,
                                            FileVersionInfo.FilePrivatePart)

                    End If

                End If

            End If

        Catch ex As Exception

            LogException(ex)

        End Try

        Return Ret

    End Function

    Public Shared Function GetHtmlMetaValue(ByVal name As String, ByVal html As String) As String
        Dim _val As String

        _val = RegexGet(html,
                            String.Format("<\s*meta\s+name\s*=\s*""\s*{0}\s*""(.*)\s*\/?\s*>", name),
                            True)

        ' When no matching meta tag is found, "" is returned without the content steps.
        If _val <> "" Then

            _val = RegexGet(_val, "\s+content\s*=\s*""(.*)""", True)
            'remove escape
            _val = Trim(Replace(RegexGet(_val, ".*""(.*)\\"".*", True), "\", ""))

        End If

        Return _val

    End Function

    Public Shared Function GetHtmlTitle(ByVal HtmlSource As String) As String

        Try

            Dim Ret As String

            ' Group 1 is the lazily matched text between the opening and closing title tags.
            Ret = RegexGetGroup(HtmlSource, "<\s*title[^>]*>(.*?)/?</title>", 1, True)

            ' Double quotes become single quotes before encoding.
            Ret = Ret.Replace("""", "'")
            Ret = Tools.HTML.EncodeHTML(Ret)

            ' The 200-character limit applies to the already encoded text.
            If Ret.Length > 200 Then
                Ret = Mid(Ret, 1, 200)
            End If

            Return Ret

        Catch ex As Exception

            LogException(ex)

            Return ""

        End Try

    End Function

    Public Shared Function GetHttpAcceptLanguage(Optional ByVal withKey As Boolean = True) As String
        Dim Ret, Language, Country As String

        Ret = ""
        Language = ""
        Country = ""

        Try

            Language = My.Computer.Info.InstalledUICulture.TwoLetterISOLanguageName()
            ' Characters 3 and 4 of a name such as "en-US" give "US". A shorter neutral name
            ' throws here and is logged. Country then stays "" while Language keeps its value.
            Country = My.Computer.Info.InstalledUICulture.Name.Substring(3, 2)

        Catch ex As Exception

            LogException(ex)

        End Try

        If withKey Then
            ' For en-US this gives "Accept-Language: en-US, en; q=0.8".
            Ret = String.Format("Accept-Language: {0}-{1}, {0}; q=0.8", Language, Country)
        Else
            Ret = String.Format("{0}-{1}, {0}; q=0.8", Language, Country)
        End If

        Return Ret
    End Function

    Public Shared Function GetImageFromFile(ByVal path As String) As Drawing.Image
        Dim ret As Drawing.Image

        ret = Nothing

        Try

            Dim byteArrayIn As Byte()

            ' Reading all bytes first releases the file before the image is built. The
            ' MemoryStream stays open for the image's lifetime.
            byteArrayIn = System.IO.File.ReadAllBytes(path)

            ret = Drawing.Image.FromStream(New System.IO.MemoryStream(byteArrayIn))

        Catch ex As Exception
            LogException(ex)
            ret = Nothing
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Returns the raw JToken for key, or default_value ("" unless given) when json is Nothing or
    ''' the key is absent.
    ''' </summary>
    Public Shared Function GetJsonValueFromKey(ByVal json As JObject,
                                               ByVal key As String,
                   Optional ByVal default_value As Object = "") As Object

        Try

            If Not json Is Nothing Then

                If Not json(key) Is Nothing Then
                    Return json(key)
                End If

            End If

        Catch ex As Exception

            LogException(ex)

        End Try

        Return [default_value]

    End Function


    Public Shared Function GetJsonValueFromKey(ByVal json As Object,
                                               ByVal keys As String(),
              Optional ByVal default_value As Object = Nothing) As String

        Try

            If Not keys Is Nothing Then

                For Each _key As String In keys

                    ' The type is compared by full name, so a JArray or JValue met before the last
                    ' key ends the walk with default_value.
                    If json.GetType.ToString <> "Newtonsoft.Json.Linq.JObject" Then
                        Return [default_value]
                    End If

                    json = json(_key)

                    If json Is Nothing Then
                        Return [default_value]
                    End If

                Next

                ' With an empty keys array, the input itself is converted to text.
                Return json.ToString()

            End If

        Catch ex As Exception
            LogException(ex)
        End Try

        Return [default_value]

    End Function

    Public Shared Function GetJsonValueFromKey(ByVal json As Object,
                                               ByVal keys As String()) As Object

        Try

            If Not keys Is Nothing Then

                For Each _key As String In keys

                    ' Unlike the overload above, a non-JObject node is returned as it is rather
                    ' than replaced by a default.
                    If json.GetType.ToString <> "Newtonsoft.Json.Linq.JObject" Then
                        Return json
                    End If

                    ' A missing key gives Nothing. On the next key, GetType then throws, and the
                    ' exception is logged and Nothing is returned.
                    json = json(_key)

                Next

                Return json

            End If

        Catch ex As Exception

            LogException(ex)

        End Try

        Return Nothing

    End Function

    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(Utils))

    Public Shared Sub LogException(ByVal ex As Exception)
        logger.Error(ex.Message, ex)
    End Sub

End Class
