Imports AutoUpdate
Imports UpdateServer

''' <summary>
''' The public helpers of AutoUpdate.exe: Lang, AutoUpdate, Utils, FileHelper, NetHelper, StringHelper,
''' the image and string extensions and Logger; downloads come from a FolderServer on 127.0.0.1.
''' </summary>
Public Class HelperTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary folder under a new Guid, so the tests never share
    ''' files.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "helpers-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As FolderServer

    Public Sub New()
        Directory.CreateDirectory(root)
        File.WriteAllText(Path.Combine(root, "abc.txt"), "abc")
        File.WriteAllText(Path.Combine(root, "empty.txt"), "")
        server = New FolderServer(root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        ' The recursive delete also removes files the tests create, such as update.log.
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub LangLoadsTheShippedTableFallsBackAndDefaults()
        Assert.NotNull(Utils.GetResource("zh-CN.xml"))
        ' A culture with no embedded table has no resource, so Lang.Load("xx-YY") has to fall
        ' back.
        Assert.Null(Utils.GetResource("xx-YY.xml"))
        Lang.Load("xx-YY")
        For Each key In {"AutoUpdaterTitle", "Downloading", "DownloadStatus", "Cancel", "ConfirmCancelUpgrade"}
            ' After that fallback every listed key still has text.
            Assert.NotEqual("", Lang.GetLang(key))
        Next
        ' The key exists in the table, so the default "x" is ignored. A missing key returns the
        ' default, as the next line shows.
        Assert.Equal("软件版本更新", Lang.GetLang("ConfirmCancelUpgradeTitle", "x"))
        Assert.Equal("default", Lang.GetLang("NoSuchKey", "default"))
    End Sub

    <Fact>
    Public Sub CheckUpdateComparesVersionsAsNumbers()
        UpdateInfo.Version = "1.9"
        ' As numbers 1.10 is newer than 1.9, although as text it would sort lower. Equal versions
        ' and "new", which is not a number, report no update.
        For Each pair In {New KeyValuePair(Of String, Boolean)("1.10", True), New KeyValuePair(Of String, Boolean)("1.9", False),
                          New KeyValuePair(Of String, Boolean)("new", False)}
            UpdateInfo.DownloadVersion = pair.Key
            Assert.Equal(pair.Value, Global.AutoUpdate.AutoUpdate.CheckUpdate())
        Next
    End Sub

    <Fact>
    Public Sub FileChecksAnswerForMissingAndExistingFiles()
        Dim file = Path.Combine(root, "abc.txt")
        Assert.False(Global.AutoUpdate.AutoUpdate.CheckFileOpen(Path.Combine(root, "missing.txt")))
        Assert.True(Global.AutoUpdate.AutoUpdate.CheckFileDelete(file))
        Assert.False(IO.File.Exists(file))
        ' CheckFileDelete deletes the file and answers True, then answers False once the file is
        ' gone.
        Assert.False(Global.AutoUpdate.AutoUpdate.CheckFileDelete(file))

        Dim other = Path.Combine(root, "empty.txt")
        Utils.DeleteFile(other)
        Assert.False(IO.File.Exists(other))
        ' A second DeleteFile on the missing file must not throw.
        Utils.DeleteFile(other)
    End Sub

    <Fact>
    Public Sub HashesOfTextAndFiles()
        Dim file = Path.Combine(root, "abc.txt")
        ' Utils.MD5 writes each byte without padding: 0x01 gives "1".
        Assert.Equal("90150983cd24fb0d6963f7d28e17f72", Utils.MD5("abc", 32))
        ' Unlike MD5, these hashes keep two digits per byte: 01 stays "01".
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Utils.GetMD5FileName("abc"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Utils.GetMD5HashFromFile(file))
        ' FileHelper writes upper-case pairs separated by dashes.
        Assert.Equal("90-01-50-98-3C-D2-4F-B0-D6-96-3F-7D-28-E1-7F-72", FileHelper.GetMD5ByFileName(file))

        Dim missing = Path.Combine(root, "missing.txt")
        Assert.Equal("", Utils.GetMD5HashFromFile(missing))
        ' On a missing file, Utils answers "" but FileHelper throws FileNotFoundException.
        Assert.Throws(Of FileNotFoundException)(Function() FileHelper.GetMD5ByFileName(missing))
    End Sub

    <Fact>
    Public Sub Base64RoundTripsAndRefusesInvalidText()
        Dim encoded = Utils.Base64.Encoder(" 中文 abc ")
        ' The round trip drops the outer spaces of " 中文 abc ".
        Assert.Equal("中文 abc", Utils.Base64.Decoder(encoded))
        ' Text that is not Base64, or Nothing, decodes to "" instead of throwing.
        Assert.Equal("", Utils.Base64.Decoder("not base64!"))
        Assert.Equal("", Utils.Base64.Decoder(Nothing))
    End Sub

    <Fact>
    Public Sub SizesAreFormattedAndReadFromTheServer()
        Assert.Equal("100 Bytes", Utils.FormatSizeFromByte(100))
        ' 1536 / 1024 = 1.5. The expected text uses ToString so that the decimal separator follows
        ' the current culture.
        Assert.Equal((1.5).ToString() & " KB", Utils.FormatSizeFromByte(1536))
        ' 1024 to the ninth power is beyond the largest unit, so the result is "".
        Assert.Equal("", Utils.FormatSizeFromByte(Math.Pow(1024, 9)))
        ' The unit names are hidden strings: the branch shows in which placeholder ends the text.
        Assert.EndsWith("[string 928]", StringHelper.GetFileSize(512))
        ' 1572864 is 1.5 x 1024 x 1024 and 1073741824 is 1024 to the third power, so the two fall
        ' in different size branches.
        Assert.EndsWith("[string 936]", StringHelper.GetFileSize(1572864))
        Assert.EndsWith("[string 920]", StringHelper.GetFileSize(1073741824))

        ' The size comes from the server's answer for abc.txt, which is 3 bytes.
        Assert.Equal(3L, Utils.GetFileSize(server.BaseUrl & "abc.txt"))
        Assert.Equal(3L, Utils.GetDownloadSize(server.BaseUrl & "abc.txt"))
        ' An unreachable URL gives 0 instead of an exception.
        Assert.Equal(0L, Utils.GetFileSize(WindowTests.UnreachableUrl()))
    End Sub

    <Fact>
    Public Sub TestUrlNeedsAReadableNonEmptyAnswer()
        Dim message = "kept"
        Assert.True(NetHelper.TestUrl(server.BaseUrl & "abc.txt", message))
        ' On success the message passed ByRef is left untouched.
        Assert.Equal("kept", message)

        Assert.False(NetHelper.TestUrl("", message))
        Assert.Equal("[string 858]", message)
        Assert.False(NetHelper.TestUrl(server.BaseUrl & "empty.txt", message))
        ' An empty URL, an empty answer and a 404 each leave a different message.
        Assert.Equal("[string 768]", message)
        Assert.False(NetHelper.TestUrl(server.BaseUrl & "missing.txt", message))
        Assert.Contains("404", message)
    End Sub

    <Fact>
    Public Sub XmlValueAndMachineId()
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml("<r><a>1</a></r>")
        Assert.Equal("1", Utils.GetXmlValue(doc.DocumentElement, "a"))
        Assert.Equal("", Utils.GetXmlValue(doc.DocumentElement, "b"))
        ' A missing child node or a Nothing parent both give "".
        Assert.Equal("", Utils.GetXmlValue(Nothing, "a"))
        ' GetVolumeInformation is Windows-only: there the id is 20 digits, elsewhere the fixed id.
        Assert.Matches("^(\d{20}|8392A764181BBF155BFA5AB16F307D12)$", Utils.GetUID())
    End Sub

    ''' <summary>20 x 10 pixels: the left half red, the right half blue.</summary>
    Private Shared Function TwoColours() As Drawing.Bitmap
        Dim b As New Drawing.Bitmap(20, 10)
        Using g = Drawing.Graphics.FromImage(b)
            g.FillRectangle(Drawing.Brushes.Red, 0, 0, 10, 10)
            g.FillRectangle(Drawing.Brushes.Blue, 10, 0, 10, 10)
        End Using
        Return b
    End Function

    <Fact>
    Public Sub ImagesAreCutAndMadeTransparent()
        Dim source = TwoColours()
        ' Cutting at (10, 0) with size 5 x 5 takes from the blue right half.
        Dim part = CType(source.GetSubImages(10, 0, 5, 5), Drawing.Bitmap)
        Assert.Equal(New Drawing.Size(5, 5), part.Size)
        Assert.Equal(Drawing.Color.Blue.ToArgb(), part.GetPixel(2, 2).ToArgb())

        Dim columns = source.GetSubImages(2, False)
        Assert.Equal(New Drawing.Size(10, 10), columns(1).Size)
        Assert.Equal(Drawing.Color.Red.ToArgb(), CType(columns(0), Drawing.Bitmap).GetPixel(5, 5).ToArgb())
        Assert.Equal(Drawing.Color.Blue.ToArgb(), CType(columns(1), Drawing.Bitmap).GetPixel(5, 5).ToArgb())
        Dim rows = source.GetSubImages(2, True)
        Assert.Equal(New Drawing.Size(20, 5), rows(1).Size)
        ' Pixel (15, 2) of row 1 is still in the blue right half.
        Assert.Equal(Drawing.Color.Blue.ToArgb(), CType(rows(1), Drawing.Bitmap).GetPixel(15, 2).ToArgb())

        Dim clear = CType(source.SetTransparent(), Drawing.Bitmap)
        Assert.Equal(0, clear.GetPixel(5, 5).A)
        Assert.Equal(255, clear.GetPixel(15, 5).A)
        ' The red pixels become fully transparent and the blue ones stay opaque. The source keeps
        ' its red alpha, so SetTransparent returns a new image.
        Assert.Equal(255, source.GetPixel(5, 5).A)
    End Sub

    <Fact>
    Public Sub StringsGetATerminatorLoseIllegalCharsAndAreCut()
        Assert.Equal("a\", "a".AppendTerminator("\"c))
        ' A terminator is added only when it is missing, and an empty string stays empty.
        Assert.Equal("a\", "a\".AppendTerminator("\"c))
        Assert.Equal("", "".AppendTerminator("\"c))
        ' The slash, the tab and the NUL are all dropped.
        Assert.Equal("abc", ("a/b" & vbTab & "c" & Chr(0)).RemoveIllegalPath())

        Using b As New Drawing.Bitmap(1, 1), g = Drawing.Graphics.FromImage(b)
            Dim font = Drawing.SystemFonts.DefaultFont
            Dim dst As String = Nothing
            Assert.Equal(Drawing.SizeF.Empty, "abc".CutOff(g, font, 1000, "...", dst))
            ' Text that fits in 1000 pixels returns SizeF.Empty and is copied to dst unchanged.
            Assert.Equal("abc", dst)
            Dim text = New String("w"c, 50)
            Dim size = text.CutOff(g, font, 60, "...", dst)
            Assert.EndsWith("...", dst)
            Assert.True(dst.Length < text.Length)
            ' Fifty "w" characters do not fit in 60 pixels, so they are shortened, "..." is
            ' appended, and the measured width stays within 60.
            Assert.True(size.Width <= 60)
        End Using
    End Sub

    <Fact>
    Public Sub LoggerWritesTaggedLinesOnceLogFileIsSet()
        Dim log As New Logger()
        Dim file = Path.Combine(root, "update.log")
        ' Nothing is written while LogFile is unset, which is why the file ends up with 3 lines.
        log.Info("before")
        log.LogFile = file
        log.Info("info")
        log.Warn("warn")
        log.[Error](New Exception("boom"))
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal(3, lines.Length)
        Assert.EndsWith(" | Info | [autoupdate.LoggerWritesTaggedLinesOnceLogFileIsSet] info", lines(0))
        ' Each line is tagged "[autoupdate.<calling method>]". Warn writes the level as "Log", and
        ' Error writes the exception's text, which starts with its type name.
        Assert.EndsWith(" | Log | [autoupdate.LoggerWritesTaggedLinesOnceLogFileIsSet] warn", lines(1))
        Assert.Contains(" | Error | [autoupdate.LoggerWritesTaggedLinesOnceLogFileIsSet] System.Exception: boom", lines(2))
    End Sub

End Class
