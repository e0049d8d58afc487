Imports System.IO
Imports log4net

Public Module FileDirectoryHelper

    Private _logger As ILog = LogManager.GetLogger(GetType(FileDirectoryHelper))
    Private _declareDirectorySeparator As String = ""
    Private _echoDirectorySeparator As String = ""

    ''' <summary>
    ''' Create directory for file.
    ''' </summary>
    ''' <param name="filePath">Path of file.</param>
    Public Sub CreateDirForFilePath(filePath As String)
        If String.IsNullOrEmpty(filePath) Then
            Return
        End If

        ' For a bare file name GetDirectoryName returns an empty string, so nothing is
        ' created.
        Dim fileDir As String = Path.GetDirectoryName(filePath)
        If Not String.IsNullOrEmpty(fileDir) AndAlso Not Directory.Exists(fileDir) Then
            Try
                Directory.CreateDirectory(fileDir)
                _logger.InfoFormat("Directory created: {0}", fileDir)
            Catch ex As Exception
                _logger.WarnFormat("Create directory error. Path:{0},Message:{1}", fileDir, ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Get file name(with extension) and directory from file path.
    ''' </summary>
    ''' <param name="fullPath">Path of file</param>
    ''' <param name="dir">Directory</param>
    ''' <param name="name">File name(with ext)</param>
    Public Sub GetFileDirAndName(fullPath As String, ByRef dir As String, ByRef name As String)
        dir = ""
        name = ""
        If String.IsNullOrEmpty(fullPath) Then
            Return
        End If

        ' Backslash wins: a forward slash is used only when the path has no backslash. For
        ' example, "C:\a\b.txt" gives dir "C:\a\" and name "b.txt", and dir keeps its trailing
        ' separator.
        Dim index As Integer = fullPath.LastIndexOf("\"c)
        If index = -1 Then
            index = fullPath.LastIndexOf("/"c)
        End If

        ' A path with no separator, or with one only at position 0 (such as "\x.txt"), comes
        ' back whole as the name, with an empty dir.
        If index = -1 OrElse index = 0 Then
            name = fullPath
            Return
        End If

        ' A trailing separator means the whole path is the dir and the name stays empty.
        Dim onlyDir As Boolean = index = fullPath.Length - 1
        If onlyDir Then
            dir = fullPath
            Return
        End If

        dir = fullPath.Substring(0, index + 1)
        name = fullPath.Substring(index + 1)
    End Sub

    ''' <summary>
    ''' Get extension
    ''' </summary>
    ''' <param name="filePath">Path of file</param>
    Public Function GetFileExt(filePath As String) As String
        Dim ext As String
        Try
            ' Path.GetExtension keeps the leading dot, unlike GetFileTitleAndExt. A path with
            ' invalid characters throws, which this turns into "".
            ext = Path.GetExtension(filePath)
        Catch ex As Exception
            ext = ""
        End Try
        Return ext
    End Function

    ''' <summary>
    ''' Get file title from file name(with or without extension).
    ''' </summary>
    ''' <param name="fullPath">Path</param>
    ''' <returns>Title</returns>
    Public Function GetFileTitle(fullPath As String) As String
        Dim dir As String = Nothing
        Dim fileName As String = Nothing
        GetFileDirAndName(fullPath, dir, fileName)

        Dim title As String = ""
        If Not String.IsNullOrEmpty(fileName) Then
            ' Only the last dot counts, so "a.tar.gz" gives "a.tar" and ".gitignore" gives an
            ' empty title.
            Dim index As Integer = fileName.LastIndexOf("."c)
            Dim hasExt As Boolean = Not (index = -1)
            If Not hasExt Then
                title = fileName
            Else
                title = fileName.Substring(0, index)
            End If
        End If

        Return title
    End Function

    ''' <summary>
    ''' Get file title and extension from file name(with extension).
    ''' </summary>
    ''' <param name="fileName">File name(with extension)</param>
    ''' <param name="title">File title.</param>
    ''' <param name="ext">File ext(without dot symbol).</param>
    Public Sub GetFileTitleAndExt(fileName As String, ByRef title As String, ByRef ext As String)
        title = ""
        ext = ""
        If String.IsNullOrEmpty(fileName) Then
            Return
        End If

        Dim index As Integer = fileName.LastIndexOf("."c)
        If index = -1 Then
            title = fileName
            Return
        End If

        ' Both branches give the same title. A trailing dot, as in "a.b.", leaves ext empty
        ' and the title "a.b".
        Dim noExt As Boolean = index = fileName.Length - 1
        If noExt Then
            title = fileName.Substring(0, index)
        Else
            title = fileName.Substring(0, index)
            ext = fileName.Substring(index + 1)
        End If
    End Sub

    ''' <summary>
    ''' Indicated whether a path is a directory or not.
    ''' </summary>
    ''' <param name="path">Path</param>
    ''' <returns>A value that indicate whether path is an existing directory.</returns>
    Public Function IsValidDir(path As String) As Boolean
        Dim val As Boolean
        Dim pathIsEmpty As Boolean = String.IsNullOrEmpty(path)
        If pathIsEmpty Then
            val = False
        Else
            val = Directory.Exists(path)
        End If
        Return val
    End Function

    ''' <summary>
    ''' Open directory.
    ''' </summary>
    ''' <param name="dirPath">Directory to open</param>
    ''' <param name="targetFile">File to select</param>
    Public Sub OpenDirectory(dirPath As String, Optional targetFile As String = "")
        Try
            ' Selecting the file takes precedence over dirPath. When neither exists, nothing
            ' opens and nothing is logged.
            Dim targetFileExists As Boolean = If(String.IsNullOrEmpty(targetFile), False, File.Exists(targetFile))
            If targetFileExists Then
                ' Explorer expects "/select," directly followed by the quoted path. The quotes
                ' keep paths with spaces whole.
                Process.Start("explorer.exe", String.Format("/select,""{0}""", targetFile))
            Else
                Dim dirExists As Boolean = Directory.Exists(dirPath)
                If dirExists Then
                    Process.Start("explorer.exe", String.Format("""{0}""", dirPath))
                End If
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Open directory error.Path:{0},Target:{1},Message:{2}", dirPath, targetFile, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Check whether the drive is existed.
    ''' </summary>
    ''' <param name="path">Path</param>
    Public Function DriveOfPathExist(path As String) As Boolean
        Dim exists As Boolean
        Dim pathIsEmpty As Boolean = String.IsNullOrEmpty(path)
        If pathIsEmpty Then
            exists = False
        Else
            Try
                Dim drives As DriveInfo() = DriveInfo.GetDrives()
                For index As Integer = 0 To drives.Length - 1
                    Dim drive As DriveInfo = drives(index)
                    ' Only ready fixed and removable drives count, so network and optical
                    ' drives always give False.
                    Dim isUsable As Boolean = drive IsNot Nothing AndAlso drive.IsReady AndAlso (drive.DriveType = DriveType.Fixed OrElse drive.DriveType = DriveType.Removable)
                    If isUsable Then
                        Dim driveName As String = drive.RootDirectory.FullName
                        ' Only the first character is compared, without case, so this works only
                        ' for paths starting with a drive letter.
                        If Not String.IsNullOrEmpty(driveName) AndAlso Char.ToUpperInvariant(driveName(0)) = Char.ToUpperInvariant(path(0)) Then
                            exists = True
                            Return exists
                        End If
                    End If
                Next
            Catch ex As Exception
                _logger.InfoFormat("Check drive existence for path:{0} error.Message:{1}", path, ex.Message)
            End Try
            exists = False
        End If
        Return exists
    End Function

End Module
