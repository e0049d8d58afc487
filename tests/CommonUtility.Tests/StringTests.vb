Imports CommonUtility

Public Class StringTests

    <Fact>
    Public Sub StringHelpersTrimCutAndClassifyText()
        Assert.True(StringHelper.IsVideo("clip.MP4"))
        Assert.False(StringHelper.IsVideo("notes.txt"))
        Assert.Equal("abc ", StringHelper.RemoveWhitetext("abc NOTE x", "NOTE"))
        ' Appending twice adds the backslash only once, because a terminator already at the end is
        ' not repeated.
        Assert.Equal("a\", StringHelper.AppendTerminator(StringHelper.AppendTerminator("a", "\"c), "\"c))
        ' The slash and the NUL character are removed, and the rest of the text is kept.
        Assert.Equal("ab.txt", StringHelper.RemoveIllegalPath("a/b.txt" & ChrW(0)))
        ' The first letter is raised and the trailing space is trimmed.
        Assert.Equal("Hello world", StringHelper.StringToUpperOne("hello world "))
        Assert.Equal("abc", StringHelper.RemoveWhitespace(" a" & vbTab & "b" & vbCrLf & "c"))
        ' The text is split at dots and each piece is parsed as an integer; an empty piece such as
        ' "1..2" throws FormatException.
        Assert.Equal({1, 2, 10}, StringHelper.GetNumByString("1.2.10"))
        ' An 8-character string is cut to five characters plus "..." even under a limit of 10,
        ' while 3 characters stay whole.
        Assert.Equal("abcde...", StringHelper.TrimString("abcdefgh", 10))
        Assert.Equal("abc", StringHelper.TrimString("abc", 10))
        Assert.False(StringHelper.CheckEncode("plain"))

        ' A Graphics taken from a small bitmap is enough to measure text.
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, 10)
            Dim dst As String = Nothing
            ' CutOff writes the shortened text, ending in the suffix, to dst and returns its
            ' measured size, which stays within the 60-pixel width.
            Dim size As SizeF = StringHelper.CutOff("a rather long line of text", g, font, 60, "…", dst)
            Assert.EndsWith("…", dst)
            Assert.InRange(size.Width, 1, 60)
            ' Text that fits comes back unchanged in dst, and the returned size is SizeF.Empty.
            Assert.Equal(SizeF.Empty, StringHelper.CutOff("ab", g, font, 600, "…", dst))
            Assert.Equal("ab", dst)
        End Using

        Assert.Equal(StringAlignment.Center, StrFormat.BothCentered.LineAlignment)
        Assert.Equal(StringAlignment.Far, StrFormat.VCenteredHFar.Alignment)
        Assert.True(StrFormat.HCentered.FormatFlags.HasFlag(StringFormatFlags.NoWrap))
    End Sub

    <Fact>
    Public Sub StringHelpersKeepTextTheyCannotWorkOn()
        Assert.Equal("abc", StringHelper.RemoveWhitetext("abc", "NOTE"))
        Assert.False(StringHelper.IsVideo("noext"))
        Assert.Null(StringHelper.AppendTerminator(Nothing, "\"c))
        Assert.Throws(Of FormatException)(Function() StringHelper.GetNumByString("1..2"))
        Dim dst As String = "x"
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            ' Empty text sets dst to "" and returns SizeF.Empty.
            Assert.Equal(SizeF.Empty, StringHelper.CutOff("", g, SystemFonts.DefaultFont, 10, "…", dst))
            Assert.Equal("", dst)
            ' A column narrower than the suffix alone keeps only the suffix.
            Assert.NotEqual(SizeF.Empty, StringHelper.CutOff("abc", g, SystemFonts.DefaultFont, 1, "…", dst))
        End Using
        ' dst holds only the suffix left by the 1-pixel call.
        Assert.Equal("…", dst)
    End Sub

End Class
