Imports CommonUtility

Public Class FileJobTests
    Inherits TempFolderTest

    <Fact>
    Public Sub FolderAndFileHelpersMeasureWriteMoveAndDelete()
        ' Five bytes plus three in a subfolder make 8, so GetDirectorySize sums file lengths at
        ' every depth.
        Dim src As String = root & "\logs"
        Directory.CreateDirectory(src & "\sub")
        File.WriteAllText(src & "\a.txt", "12345")
        File.WriteAllText(src & "\sub\b.txt", "123")
        Assert.Equal(8L, DirectoryHelper.GetDirectorySize(src))


        Assert.True(Utils.WriteFile(root & "\w.txt", "text"))
        ' WriteTextToFile replaces the earlier content rather than appending, as the later read of
        ' 'other' shows.
        Assert.True(Utils.WriteTextToFile(root & "\w.txt", "other"))
        Assert.True(Utils.SaveStreamToFile(root & "\s.bin", New MemoryStream({1, 2, 3})))
        Assert.Equal({CByte(1), CByte(2), CByte(3)}, File.ReadAllBytes(root & "\s.bin"))
        ' MoveFile succeeds onto an existing file, which then holds the moved text, and the source
        ' is gone.
        Assert.True(Utils.MoveFile(root & "\w.txt", root & "\s.bin"))
        Assert.Equal("other", File.ReadAllText(root & "\s.bin"))
        Assert.False(File.Exists(root & "\w.txt"))

        File.SetAttributes(root & "\s.bin", FileAttributes.ReadOnly)
        Utils.DeleteFile(root & "\s.bin")
        Assert.False(File.Exists(root & "\s.bin"))

        ' DeleteFolders removes files at every depth but keeps the folders; DeleteFolder then
        ' removes the folder itself.
        DirectoryHelper.DeleteFolders(src)
        Assert.True(Directory.Exists(src & "\sub"))
        Assert.Empty(Directory.GetFiles(src, "*", SearchOption.AllDirectories))
        DirectoryHelper.DeleteFolder(src)
        Assert.False(Directory.Exists(src))
    End Sub

    <Fact>
    Public Sub FileHelpersReportFailureOnMissingOrBadInput()
        ' A missing source, a Nothing stream and a missing parent folder give False instead of
        ' throwing.
        Assert.False(Utils.MoveFile(root & "\none.txt", root & "\dest.txt"))
        Assert.False(Utils.SaveStreamToFile(root & "\x.bin", Nothing))
        Assert.False(Utils.WriteFile(root & "\x.bin", CType(Nothing, Stream)))
        Assert.False(Utils.WriteTextToFile(root & "\no\such\dir\x.txt", "t"))
        ' Missing paths are deleted or recycled quietly, but GetDirectorySize throws.
        Utils.DeleteFile(root & "\none.txt")
        DirectoryHelper.DeleteFolder(root & "\none")
        Assert.Throws(Of DirectoryNotFoundException)(Function() DirectoryHelper.GetDirectorySize(root & "\none"))
        Utils.SendFileToRecycleBin(root & "\none.txt")
    End Sub

    <Fact>
    Public Sub GetNoDuplicateNameCountsOnFromATakenName()
        Dim report As String = Path.Combine(root, "report.txt")
        ' A free path comes back unchanged; a taken one gets '(2)' before the extension.
        Assert.Equal(report, Utils.GetNoDuplicateName(report))
        File.WriteAllText(report, "")
        Assert.Equal(Path.Combine(root, "report(2).txt"), Utils.GetNoDuplicateName(report))
        File.WriteAllText(Path.Combine(root, "report(2).txt"), "")
        File.WriteAllText(Path.Combine(root, "report(3).txt"), "")
        ' From '(2)', counting goes past the taken '(3)' to '(4)' rather than adding a second
        ' suffix.
        Assert.Equal(Path.Combine(root, "report(4).txt"), Utils.GetNoDuplicateName(Path.Combine(root, "report(2).txt")))
    End Sub

    <Fact>
    Public Sub PathNamesSplitOnTheLastSeparatorAndDot()
        Dim dir As String = Nothing, name As String = Nothing, title As String = Nothing, ext As String = Nothing
        ' The split is at the last backslash, which stays on the folder part: 'C:\a\' and
        ' 'b.tar.gz'.
        FileDirectoryHelper.GetFileDirAndName("C:\a\b.tar.gz", dir, name)
        Assert.Equal({"C:\a\", "b.tar.gz"}, {dir, name})
        FileDirectoryProcessor2.GetFileDirAndName("c:\aaa\", dir, name)
        Assert.Equal({"c:\aaa\", ""}, {dir, name})
        ' A backslash at the very start is not taken as a split, so the whole string is the name.
        FileDirectoryHelper.GetFileDirAndName("\x.txt", dir, name)
        Assert.Equal({"", "\x.txt"}, {dir, name})
        ' Only the last extension is dropped, whatever the dots in folder names; a forward slash
        ' also separates, and a trailing dot adds nothing.
        Assert.Equal("f.tar", FileDirectoryHelper.GetFileTitle("c:\x.y\f.tar.gz"))
        Assert.Equal("f", FileDirectoryProcessor2.GetFileTitle("dir/f."))
        ' GetFileTitleAndExt gives the extension without its dot, while GetFileExt keeps it; with
        ' no dot the extension is empty.
        FileDirectoryProcessor2.GetFileTitleAndExt("a.b.txt", title, ext)
        Assert.Equal({"a.b", "txt"}, {title, ext})
        FileDirectoryHelper.GetFileTitleAndExt("abc", title, ext)
        Assert.Equal({"abc", ""}, {title, ext})
        Assert.Equal(".gz", FileDirectoryHelper.GetFileExt("f.tar.gz"))
        Assert.True(FileDirectoryHelper.IsValidDir(root))
        Assert.False(FileDirectoryProcessor2.IsValidDir(""))

        FileDirectoryHelper.CreateDirForFilePath(Path.Combine(root, "new", "f.txt"))
        Assert.True(Directory.Exists(Path.Combine(root, "new")))
        ' Both are shared: the schedule folder is 'Schedule' under the given root, and
        ' AutoSaveDirectory is the root itself.
        FileDirectoryProcessor2.IntializeDefaultOutputDirectory(root)
        Assert.Equal(Path.Combine(root, "Schedule"), FileDirectoryProcessor2.DefaultScheduleDirectory)
        Assert.Equal(root, FileDirectoryProcessor2.AutoSaveDirectory)
    End Sub

    <Fact>
    Public Sub GenerateFileNameFillsEachPlaceholderOfThePattern()
        ' Pattern is shared; month and day come zero-padded, %h%m%s gives six digits and %c a
        ' number.
        FileNameHelper.Pattern = "shot_%Y-%M-%D_%h%m%s_%c"
        Dim name As String = FileNameHelper.GenerateFileName(FileNameRule.Pattern)
        Assert.Matches("^shot_\d{4}-\d\d-\d\d_\d{6}_\d+$", name)
        Assert.Matches("^\d+_\d+_\d+_\d+_\d+_\d+$", FileNameHelper.GenerateFileName(FileNameRule.Datetime))
        Dim first As Integer = CInt(FileNameHelper.GenerateFileName(FileNameRule.Number))
        Assert.Equal(first + 1, CInt(FileNameHelper.GenerateFileName(FileNameRule.Number)))
        ' With False the parts are not zero-padded and the milliseconds are the seventh part:
        ' 2024, 3, 5, 6, 7, 8, 9.
        Assert.Equal("2024_3_5_6_7_8_9", FileNameHelper.GetFileNameFromTime(New DateTimeOffset(2024, 3, 5, 6, 7, 8, 9, TimeSpan.Zero), False))
        Assert.Equal("ab.txt", FileNameHelper.RemoveErrorChars("a/b.txt" & ChrW(0)))
        ' A one-character pattern fails in the scan and gives the fallback name.
        FileNameHelper.Pattern = "%"
        Assert.Equal("FileNameHelper_Generate_Errors", FileNameHelper.GenerateFileName(FileNameRule.Pattern))
    End Sub

    <Fact>
    Public Sub TextFileAppendsTimedLinesAndReportsAFailedWrite()
        Dim log As String = Path.Combine(root, "t.log")
        ' Each call appends a line ending in '::' and the message; a missing folder gives False
        ' instead of throwing.
        Assert.True(TextFile.WriteLog(log, "first"))
        Assert.True(TextFile.WriteLog(log, "second"))
        Dim lines As String() = File.ReadAllLines(log)
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("::second", lines(1))
        Assert.False(TextFile.WriteLog(Path.Combine(root, "no", "t.log"), "x"))
        Assert.Null(TextFile.ReadTemp("nobody-" & Guid.NewGuid().ToString("N")))
    End Sub

    <Fact>
    Public Sub TempPasswordIsStoredEncryptedAndReadBack()
        Dim simulator As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Simulator")
        ' Whether the Simulator folder existed is recorded so Finally removes it only if this test
        ' made it.
        Dim made As Boolean = Not Directory.Exists(simulator)
        ' The stored file is the bare name plus '.binary' in the shared USER folder; a fresh GUID
        ' keeps runs apart.
        Dim file As String = Path.Combine(simulator, "USER", "user-" & Guid.NewGuid().ToString("N") & ".binary")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Try
            TextFile.WriteTemp(Path.GetFileNameWithoutExtension(file), "pass word 1")
            ' Read as UTF-16 the stored bytes do not contain the clear text, yet ReadTemp returns
            ' it.
            Assert.DoesNotContain("pass word 1", Text.Encoding.Unicode.GetString(IO.File.ReadAllBytes(file)))
            Assert.Equal("pass word 1", TextFile.ReadTemp(Path.GetFileNameWithoutExtension(file)))
            ' A file written in plain text before still reads.
            IO.File.WriteAllText(file, "old pass", Text.Encoding.Unicode)
            Assert.Equal("old pass", TextFile.ReadTemp(Path.GetFileNameWithoutExtension(file)))
        Finally
            IO.File.Delete(file)
            If made Then Directory.Delete(simulator, True)
        End Try
    End Sub

End Class
