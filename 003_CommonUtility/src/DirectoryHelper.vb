' Provides shared helpers that walk folder trees recursively through System.IO to copy, delete or
' measure them. Each method calls itself once for each subfolder, and paths are split on the last
' backslash to get entry names. CopyDirectory places the source folder inside the target.
' CopyFiles copies only the source's contents into the target.
Imports System.IO

Public Class DirectoryHelper
    '文件夹拷贝
    Public Shared Sub CopyDirectory(ByVal srcdir As String, ByVal desdir As String)
        Dim foldername As String
        Dim desfolderdir As String
        Dim filenames As String()
        Dim isrootdir As Boolean
        Dim i As Integer
        Dim fname As String
        Dim isfiledir As Boolean
        Dim desfilename As String
        Dim desMissing As Boolean
        Dim subdirMissing As Boolean
        Dim subdir As String
        ' The source folder's own name is kept, so "C:\a\data" copied to "D:\bak" lands in
        ' "D:\bak\data", and copied to "D:\" it lands in "D:\data" through the root check below.
        foldername = srcdir.Substring(srcdir.LastIndexOf("\") + 1) '分割到文件名    
        desfolderdir = desdir & "\" & foldername
        isrootdir = desdir.LastIndexOf("\") = desdir.Length - 1
        If isrootdir = True Then
            desfolderdir = desdir & foldername
        End If
        filenames = Directory.GetFileSystemEntries(srcdir)
        For i = 0 To filenames.Length - 1
            fname = filenames(i)
            ' Any entry that is not an existing directory is treated as a file.
            isfiledir = Not Directory.Exists(fname)
            If isfiledir = True Then
                desfilename = fname.Substring(fname.LastIndexOf("\") + 1)
                desfilename = desfolderdir & "\" & desfilename
                ' The target folder is created only when a file is copied into it, so an empty
                ' top-level source produces nothing.
                desMissing = Not Directory.Exists(desfolderdir)
                If desMissing = True Then
                    Directory.CreateDirectory(desfolderdir)
                End If
                ' File.Copy is called without overwrite, so an existing target file raises an
                ' exception.
                File.Copy(fname, desfilename)
            Else
                subdir = desfolderdir & "\" & fname.Substring(fname.LastIndexOf("\") + 1)
                subdirMissing = Not Directory.Exists(subdir)
                If subdirMissing = True Then
                    Directory.CreateDirectory(subdir)
                End If
                ' The recursive call is passed the parent target because it appends the
                ' subfolder's own name itself.
                CopyDirectory(fname, desfolderdir)
            End If
        Next
    End Sub

    '删除文件夹：
    Public Shared Sub DeleteFolder(ByVal deleteDirectory As String)

        Dim folders As String()
        Dim isFolder As Boolean
        Dim dir As String
        Dim y As Integer

        If Directory.Exists(deleteDirectory) Then

            folders = Directory.GetFileSystemEntries(deleteDirectory)
            For y = 0 To folders.Length - 1
                dir = folders(y)
                ' Entries that are not existing files are recursed into as folders.
                isFolder = Not File.Exists(dir)
                If (isFolder = True) Then
                    DeleteFolder(dir)
                Else
                    ' Attributes are reset first so that read-only files can also be deleted.
                    File.SetAttributes(dir, FileAttributes.Normal)
                    File.Delete(dir)
                End If
            Next
            ' A non-recursive delete works here because the loop has already emptied the folder; a
            ' path that does not exist is ignored.
            Directory.Delete(deleteDirectory)

        End If
    End Sub

    ''' <summary>
    ''' Returns the total byte length of every file below the path, with the folder entries
    ''' themselves adding nothing.
    ''' </summary>
    Public Shared Function GetDirectorySize(ByVal path As String) As Long
        '定义一个变量来存储大小   
        Dim size As Long = 0, dd As DirectoryInfo
        '创建一个DirectoryInfo对象   
        Dim mydir As New DirectoryInfo(path)
        '获取DirectoryInfo对象中的所有文件   
        Dim fis() As FileInfo = mydir.GetFiles()
        Dim i As Integer

        '遍历所有的文件，将文件的大小相加   
        For i = 0 To fis.Length - 1
            size += fis(i).Length

        Next
        '获取DirectoryInfo对象中的所有目录   
        Dim dds() As DirectoryInfo = mydir.GetDirectories()
        '遍历所有的目录   
        For Each dd In dds
            '然后通过递归，查询子目录中的文件大小   
            size += GetDirectorySize(dd.FullName)
        Next
        '返回最后的合计出来的大小   
        Return size
    End Function
    ''' <summary>
    ''' Deletes files only and leaves the folder tree in place; any exception is swallowed, so
    ''' deletion silently stops at the first failure.
    ''' </summary>
    Public Shared Sub DeleteFolders(ByVal dir As String)
        Try
            Dim d As String
            Dim finfo As FileInfo
            Dim attr As FileAttributes
            Dim i As Integer
            Dim strs As String() = Directory.GetFileSystemEntries(dir)
            For i = 0 To strs.Length - 1
                d = strs(i)
                If Not File.Exists(d) Then
                    DeleteFolders(d)
                Else
                    finfo = New FileInfo(d)
                    attr = finfo.Attributes
                    ' ReadOnly is found by searching the attribute flags' text form.
                    If attr.ToString().IndexOf("ReadOnly") <> -1 Then
                        finfo.Attributes = FileAttributes.Normal
                    End If
                    File.Delete(d)
                End If
            Next
        Catch exp As Exception
        End Try
    End Sub
    Public Shared Sub CopyFiles(ByVal varFromDirectory As String, ByVal varToDirectory As String)
        Try
            ' The target is created even when the source does not exist.
            Directory.CreateDirectory(varToDirectory)
            Dim fromisExit As Boolean = Directory.Exists(varFromDirectory)
            If fromisExit Then
                Dim subDirs() As String = Directory.GetDirectories(varFromDirectory)
                If subDirs.Length > 0 Then
                    For Each subdir As String In subDirs
                        ' The substring keeps its leading backslash, so joining gives target\name;
                        ' subfolders are copied before files.
                        CopyFiles(subdir, varToDirectory + subdir.Substring(subdir.LastIndexOf("\")))
                    Next
                End If
                Dim files() As String = Directory.GetFiles(varFromDirectory)
                If files.Length > 0 Then
                    For Each filePath As String In files
                        File.Copy(filePath, varToDirectory + filePath.Substring(filePath.LastIndexOf("\")))
                    Next
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine("操作文件失败：" + ex.Message)
            ' The caller learns that the copy stopped partway.
            Throw
        End Try

    End Sub
End Class
