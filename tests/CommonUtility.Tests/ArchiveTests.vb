Imports CommonUtility

''' <summary>
''' Each test starts with a.txt, b.txt and an empty out folder inside the root that TempFolderTest
''' provides.
''' </summary>
Public Class ArchiveTests
    Inherits TempFolderTest

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(root, "out"))
        File.WriteAllText(Path.Combine(root, "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(root, "b.txt"), "beta")
    End Sub

    Private Function Files() As String()
        ' missing.txt is never created, so each archive call also receives a listed file that does
        ' not exist, alongside a.txt and b.txt.
        Return {Path.Combine(root, "a.txt"), Path.Combine(root, "missing.txt"), Path.Combine(root, "b.txt")}
    End Function

    <Fact>
    Public Sub ZipFilesAndUnzipRoundTripThroughSevenZip()
        Dim archive As String = Path.Combine(root, "pack.bin")
        Assert.Equal(archive, Utils.ZipFiles(Files(), Utils.enumZipType.Zip, archive))
        ' The -tzip switch makes a zip whatever the name says.
        Assert.Equal("PK", Text.Encoding.ASCII.GetString(File.ReadAllBytes(archive), 0, 2))

        Dim errorMsg As String = "untouched"
        ' On success, Unzip leaves errorMsg as it was.
        Assert.True(Utils.Unzip(archive, Path.Combine(root, "out"), errorMsg))
        Assert.Equal("untouched", errorMsg)
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(root, "out", "a.txt")))
        Assert.Equal("beta", File.ReadAllText(Path.Combine(root, "out", "b.txt")))
    End Sub

    <Fact>
    Public Sub ZipFilesNamesItsDefaultOutputAfterTheArchiveType()
        Dim archive As String = Utils.ZipFiles(Files(), Utils.enumZipType.Zip7)
        Try
            ' Without an output path, the archive goes to Output.7z in the program's folder,
            ' outside root, hence the delete in Finally.
            Assert.Equal(Path.Combine(PathUtils.CurrApp, "Output.7z"), archive)
            ' A 7z archive begins with the two characters 7z.
            Assert.Equal("7z", Text.Encoding.ASCII.GetString(File.ReadAllBytes(archive), 0, 2))
        Finally
            File.Delete(archive)
        End Try
    End Sub

    <Fact>
    Public Sub ZipFilesReportsAnArchiverFailure()
        ' The destination is a text file, which the archiver cannot add to.
        Dim notes As String = Path.Combine(root, "notes.zip")
        File.WriteAllText(notes, "not an archive")
        ' "" is returned in place of the archive path when the archiver fails.
        Assert.Equal("", Utils.ZipFiles(Files(), Utils.enumZipType.Zip, notes))
    End Sub

    <Fact>
    Public Sub UnzipReportsTheArchiverErrorForABadArchive()
        Dim bad As String = Path.Combine(root, "a.txt")
        Dim errorMsg As String = ""
        Assert.False(Utils.Unzip(bad, Path.Combine(root, "out"), errorMsg))
        ' A failed extraction puts a nonzero error code into errorMsg.
        Assert.Matches("Error code: [1-9]", errorMsg)
    End Sub

    <Fact>
    Public Sub WithoutAnArchiverNothingRuns()
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Try
            ' With PATH emptied, no archiver can be found: GetWinDir gives "", Unzip returns False
            ' without touching errorMsg, and ZipFiles returns "" without creating the file; PATH
            ' is process-wide, so Finally restores it.
            Environment.SetEnvironmentVariable("PATH", "")
            Assert.Equal("", Utils.GetWinDir())
            Dim errorMsg As String = "untouched"
            Assert.False(Utils.Unzip(Files()(0), root, errorMsg))
            Assert.Equal("untouched", errorMsg)
            Assert.Equal("", Utils.ZipFiles(Files(), IO.Path.Combine(root, "x.zip")))
            Assert.False(File.Exists(IO.Path.Combine(root, "x.zip")))
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
    End Sub

End Class
