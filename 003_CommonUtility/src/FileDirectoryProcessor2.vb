' Splits path strings into directory, name, title and extension by finding the last separator or
' dot, without touching the file system, and GetFileTitle builds on GetFileDirAndName. Other
' routines check directories and drive letters and open folders in the shell. The module also
' keeps shared default output and schedule directories, which stay empty until
' IntializeDefaultOutputDirectory is called, while AutoSaveDirectory falls back to the output
' default.
Imports System.IO
Imports System.Runtime.InteropServices

Public Module FileDirectoryProcessor2
    ''' <summary>
    ''' Get the file path without its extension, and the extension
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="title">no extension</param>
    ''' <param name="ext">no dot</param>
    ''' <remarks></remarks>
    Public Sub GetFileTitleAndExt(ByVal fileName As String, <Out()> ByRef title As String, <Out()> ByRef ext As String)
        ext = ""
        title = ""

        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        ' Works on the whole string, so any directory part stays in the title; "a.b.txt" gives
        ' title "a.b" and ext "txt".
        Dim index As Integer = fileName.LastIndexOf("."c)

        If index = -1 Then
            title = fileName
        ElseIf index = fileName.Length - 1 Then
            title = fileName.Substring(0, index)
        Else
            title = fileName.Substring(0, index)
            ext = fileName.Substring(index + 1)
        End If
    End Sub


    ''' <summary>
    ''' Get the file name from file path without extension
    ''' </summary>
    ''' <param name="fullPath">full path of file, folder or only file name</param>
    ''' <returns>only file name without extension</returns>
    ''' <remarks></remarks>
    Public Function GetFileTitle(ByVal fullPath As String) As String
        Dim fileName As String = Nothing
        Dim dir As String = Nothing
        Dim title As String

        ' Only the name part is searched for a dot, so dots in folder names are ignored.
        GetFileDirAndName(fullPath, dir, fileName)

        title = ""

        If Not String.IsNullOrEmpty(fileName) Then
            ' The last dot wins: "c:\x\a.b.txt" gives name "a.b.txt" and title "a.b"; ".ini" gives
            ' an empty title.
            Dim index As Integer = fileName.LastIndexOf("."c)
            If index <> -1 Then
                If index = fileName.Length - 1 Then   '***  .~  *** this is a file
                    title = fileName.Substring(0, index)
                Else
                    title = fileName.Substring(0, index)
                End If
            Else
                title = fileName
            End If
        End If

        Return title
    End Function
    ''' <summary>
    ''' Get the file's directory path and name with extension
    ''' </summary>
    ''' <param name="fullPath">file full path or folder path</param>
    ''' <param name="dir">directory path of file</param>
    ''' <param name="name">file name with extension</param>
    ''' <remarks></remarks>
    Public Sub GetFileDirAndName(ByVal fullPath As String, <Out()> ByRef dir As String, <Out()> ByRef name As String)
        name = ""
        dir = ""

        If String.IsNullOrEmpty(fullPath) Then
            Return
        End If

        ' Backslash is preferred; a forward slash is only looked for when the string has no
        ' backslash at all.
        Dim index As Integer = fullPath.LastIndexOf("\"c)
        If index = -1 Then
            index = fullPath.LastIndexOf("/"c)
        End If

        ' A separator at index 0, as in "\file", is not taken as a directory, so the whole string
        ' becomes the name.
        If index = -1 OrElse index = 0 Then
            name = fullPath
        ElseIf index = fullPath.Length - 1 Then  '***   "c:\aaa\"
            dir = fullPath
        Else
            ' The directory keeps its trailing separator: "c:\aaa\b.txt" has index 6, giving dir
            ' "c:\aaa\" and name "b.txt".
            dir = fullPath.Substring(0, index + 1)
            name = fullPath.Substring(index + 1)
        End If
    End Sub

    Public Function IsValidDir(ByVal path As String) As Boolean
        Dim result As Boolean
        result = False
        If Not String.IsNullOrEmpty(path) Then
            If IO.Directory.Exists(path) Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only the first character of path is compared, case-insensitively, with each ready fixed or
    ''' removable drive's root, so "d:\x" matches root "D:\"; network and optical drives never
    ''' match.
    ''' </summary>
    Public Function DriveOfPathExist(ByVal path As String) As Boolean
        Dim result As Boolean
        result = False

        If String.IsNullOrEmpty(path) Then
            result = False
        Else
            Try
                Dim drives() As DriveInfo
                drives = DriveInfo.GetDrives

                Dim i As Integer
                Dim upperBound As Integer
                Dim drv As DriveInfo

                upperBound = drives.Length
                i = 0

                Do While i <= upperBound
                    drv = drives(i)

                    If drv IsNot Nothing AndAlso drv.IsReady AndAlso (drv.DriveType = DriveType.Fixed OrElse drv.DriveType = DriveType.Removable) Then
                        'Find which drive is the path.
                        Dim name As String = drv.RootDirectory.FullName
                        If Not String.IsNullOrEmpty(name) AndAlso Char.ToUpperInvariant(name.Chars(0)) = Char.ToUpperInvariant(path.Chars(0)) Then
                            result = True
                            Return result
                        End If
                    End If

                    i = i + 1
                Loop
            Catch ex As Exception

            End Try

            result = False
        End If

        Return result
    End Function

    Public Sub OpenDirectory(ByVal dirPath As String, Optional ByVal targetFile As String = "")
        Try
            ' An existing target file is shown selected in its folder instead of dirPath.
            ' All failures are swallowed.
            If Not String.IsNullOrEmpty(targetFile) AndAlso File.Exists(targetFile) Then
                Process.Start("explorer.exe", String.Format("/select,""{0}""", targetFile))
            Else
                If Directory.Exists(dirPath) Then
                    ' Shell execution opens the folder with its default handler, usually a
                    ' file-manager window.
                    Process.Start(New ProcessStartInfo(dirPath) With {.UseShellExecute = True})
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private _defaultOutputDirectory As String = ""
    Private _defaultScheduleDirectory As String = ""
    ''' <summary>
    ''' Public and writable, so callers may set it directly; AutoSaveDirectory only fills it when it
    ''' is empty.
    ''' </summary>
    Public OutputAutoSaveDir As String

    Public ReadOnly Property AutoSaveDirectory() As String
        Get
            ' The default is copied in on read, so a later change of the default output directory
            ' does not affect an already filled value; while the default is still empty this check
            ' repeats on each read.
            If String.IsNullOrEmpty(OutputAutoSaveDir) Then
                OutputAutoSaveDir = DefaultOutputDirectory
            End If

            Return OutputAutoSaveDir
        End Get
    End Property
    Public ReadOnly Property DefaultOutputDirectory() As String
        Get
            Return _defaultOutputDirectory
        End Get
    End Property
    Public ReadOnly Property DefaultScheduleDirectory() As String
        Get
            Return _defaultScheduleDirectory
        End Get
    End Property

    ''' <summary>
    ''' Sets the output directory, then makes sure a "Schedule" subfolder exists beneath it.
    ''' </summary>
    Public Sub IntializeDefaultOutputDirectory(ByVal dir As String)
        _defaultOutputDirectory = dir

        Dim sd As String
        sd = IO.Path.Combine(DefaultOutputDirectory, "Schedule")
        If Not IO.Directory.Exists(sd) Then
            Try
                IO.Directory.CreateDirectory(sd)
            Catch ex As Exception
                ' If the subfolder cannot be created, the schedule directory falls back to the
                ' output directory itself.
                sd = ""
            End Try
        End If

        If sd <> "" Then
            _defaultScheduleDirectory = sd
        Else
            _defaultScheduleDirectory = _defaultOutputDirectory
        End If
    End Sub


End Module
