' Finds the language files (*.rlf) in a language folder and reads each one's "LanguageInfo" JSON
' value as its display name. Each readable file becomes a LangInfo entry in the shared
' Languages.LangInfo list, together with its file path, base name, optional flag image path and,
' on request, the loaded image. GetLangFiles must set the LangPath field before GetImageFile runs,
' because image paths are built from that field.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace LangUtils
Public Class LangUtils

    Dim LangPath As String
    Sub New()
    End Sub
    Public Sub GetLangFiles(Optional LangPath As String = "", Optional ReadImage As Boolean = True)
        Dim Files() As String
        ' An empty or omitted path falls back to a "Languages" folder under the application's
        ' startup directory.
        Dim DefaultLangPath As Boolean = String.IsNullOrEmpty(LangPath)
        If DefaultLangPath = True Then
            Me.LangPath = Application.StartupPath
            Me.LangPath = Path.Combine(Me.LangPath, "Languages")
        Else
            Me.LangPath = LangPath
        End If

        ' A missing folder stops the whole call, while errors in single files are only skipped
        ' below.
        Dim missingDir As Boolean = Not Directory.Exists(Me.LangPath)
        If missingDir Then
            Throw New Exception(String.Format("Langpath {0} does not exist", Me.LangPath))
        End If


        Dim i As Integer = 0
        Files = Directory.GetFiles(Me.LangPath, "*.rlf", SearchOption.TopDirectoryOnly)
        For Each langFile As String In Files
            ' Any failure for one file, such as bad JSON or a missing "LanguageInfo" key, is
            ' swallowed, and that file adds no entry.
            Try
                Dim displayName As String
                Using sr As StreamReader = File.OpenText(langFile)
                    Using reader As JsonTextReader = New JsonTextReader(sr)
                        Dim o As JObject = CType(JToken.ReadFrom(reader), JObject)
                        displayName = o("LanguageInfo").ToString()
                    End Using
                End Using
                If Not displayName Is Nothing Then
                    ' For example, Languages/German.rlf gives the LanguageName "German".
                    Dim origfilename As String = Path.GetFileNameWithoutExtension(langFile)
                    Dim objLangInfo As New LangInfo()
                    objLangInfo.DisplayName = displayName
                    objLangInfo.FilePath = langFile
                    objLangInfo.LanguageName = origfilename
                    objLangInfo.ImageFile = GetImageFile(origfilename)
                    If ReadImage Then objLangInfo.Image = LoadImage(objLangInfo.ImageFile)
                    Languages.LangInfo.Add(objLangInfo)
                    objLangInfo = Nothing
                End If
                ' The list is sorted again after each file, with a LangInfo instance used as the
                ' comparer.
                If Languages.LangInfo.Count > 0 Then Languages.LangInfo.Sort(New LangInfo())
            Catch ex As Exception
            End Try

        Next


    End Sub


#Region "private"
    Private Function LoadImage(ByVal imageFile As String) As Image
        Dim result As Image
        Dim notExists As Boolean = Not File.Exists(imageFile)
        If notExists Then
            result = Nothing
        Else
            ' GDI+ reads from the source stream for as long as the image lives, so the image
            ' gets a memory copy of the file that stays open with it.
            result = Image.FromStream(New MemoryStream(File.ReadAllBytes(imageFile)))
        End If
        Return result
    End Function
    Private Function GetImageFile(languageName As String) As String
        ' The candidates are tried in order, so an .ico file wins over a .png file.
        Dim strImages() As String = {"Resources/Countries/FamFamFam/World.ico", "Resources/Countries/FamFamFam/world.png"}
        For Each img As String In strImages
            ' For example, "German" gives
            ' <LangPath>/German.Resources/Countries/FamFamFam/World.ico.
            Dim imagefile As String = Path.Combine(Me.LangPath, String.Concat(languageName, ".", img))
            Dim Imgexists As Boolean = File.Exists(imagefile)
            If Imgexists Then
                Return imagefile
            End If
        Next

        ' With no match, LoadImage gets Nothing, File.Exists returns false for it, and the image
        ' stays Nothing.
        Return Nothing
    End Function
#End Region
End Class
End Namespace
