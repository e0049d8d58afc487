Imports CommonUtility
Imports CommonUtility.LangUtils

Public Class LanguageTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Counts LanguageChanged events; xUnit makes a new instance for each test, so it starts at
    ''' zero.
    ''' </summary>
    Private changes As Integer

    Private Sub Changed()
        changes += 1
    End Sub

    Private Sub ChangeTo(name As String)
        ' The handler is attached only around the one call, so changes made elsewhere are not
        ' counted and the shared event keeps no handler of this instance.
        AddHandler LangHelper.LanguageChanged, AddressOf Changed
        Try
            LangHelper.ChangedLanguage(New LangInfo With {.LanguageName = name, .DisplayName = name})
        Finally
            RemoveHandler LangHelper.LanguageChanged, AddressOf Changed
        End Try
    End Sub

    ''' <summary>Changes to a language whose file is bad JSON, which empties the loaded data.</summary>
    Private Sub ChangeToBroken()
        ' A cut-off JSON file is written into the Language folder beside the running program and
        ' deleted right after the change.
        Dim broken As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Language", "Broken.json")
        File.WriteAllText(broken, "{ ""LANGUAGE"": ")
        Try
            ChangeTo("Broken")
        Finally
            File.Delete(broken)
        End Try
    End Sub

    ''' <summary>Leaves the shared language state as a new process has it, for the other tests.</summary>
    Private Sub Reset()
        ' The broken language empties the loaded strings, then the current name and info are
        ' cleared.
        ChangeToBroken()
        LangHelper.lang = Nothing
        LangHelper.CurLangInfo = Nothing
    End Sub

    <Fact>
    Public Sub ChangedLanguageLoadsTheShippedStringsAndTheCodesMapBothWays()
        Try
            ' Both changes raise the event, 'Klingon' included; lookup keys are the Chinese source
            ' strings.
            ChangeTo("Klingon")
            ChangeTo("English")
            Assert.Equal(2, changes)
            Assert.Equal("English", LangHelper.lang)
            Assert.Equal("No updates available", LangHelper.GetLang("暂无更新", "暂无更新"))
        Finally
            Reset()
        End Try

        ' Names and codes map both ways; 'none' stands for '中文(简体)', an unknown code gives an
        ' empty string, and a combined name maps to its second language's code.
        Assert.Equal("de", Languages.GetLanguageCode("Deutsch"))
        Assert.Equal("Deutsch", Languages.LangCodeToName("de"))
        Assert.Equal("none", Languages.GetLanguageCode("中文(简体)"))
        Assert.Equal("中文(简体)", Languages.LangCodeToName("none"))
        Assert.Equal("", Languages.LangCodeToName("xx"))
        Assert.Equal("nl", Languages.GetLanguageCode("简体中文 + Nederlands"))
        Assert.Equal("简体中文 + Nederlands", Languages.LangCodeToName("nl"))
        Assert.Equal("ar", Languages.GetLanguageCode("简体中文 + العربية"))
        Assert.Equal("简体中文 + العربية", Languages.LangCodeToName("ar"))
        ' A known name comes back as given; an unknown one falls back to '中文(简体)'.
        Assert.Equal("english", Languages.GetCorrectLangName("english"))
        Assert.Equal("中文(简体)", Languages.GetCorrectLangName("Klingon"))
    End Sub

    <Fact>
    Public Sub BadMissingOrRepeatedLanguagesKeepTheLoadedStrings()
        Try
            ChangeTo("English")
            changes = 0
            ' Neither the same language again nor Nothing raises the event.
            ChangeTo("English")
            LangHelper.ChangedLanguage(Nothing)
            Assert.Equal(0, changes)
            ' A missing key returns the fallback, or Nothing when none is given.
            Assert.Equal("fallback", LangHelper.GetLang("no such key", "fallback"))
            Assert.Null(LangHelper.GetLang("no such key"))

            ' Load empties the data before it parses, so only the fallback text is left.
            ChangeToBroken()
            ' The failed load raises no event, yet the current name becomes 'Broken'.
            Assert.Equal(0, changes)
            Assert.Equal("Broken", LangHelper.lang)
            Assert.Equal("检查更新", LangHelper.GetLang("检查更新", "检查更新"))
            ChangeTo("English")
            Assert.Equal("Check for updates", LangHelper.GetLang("检查更新"))
        Finally
            Reset()
        End Try
    End Sub

    <Fact>
    Public Sub LanguageFilesAreReadSortedAndBadOnesSkipped()
        ' Files are written out of order, plus one bad JSON file and one without LanguageInfo,
        ' which are skipped.
        File.WriteAllText(Path.Combine(root, "b.rlf"), "{""LanguageInfo"":""Beta""}")
        File.WriteAllText(Path.Combine(root, "a.rlf"), "{""LanguageInfo"":""Alpha""}")
        File.WriteAllText(Path.Combine(root, "g.rlf"), "{""LanguageInfo"":""Gamma""}")
        File.WriteAllText(Path.Combine(root, "d.rlf"), "{""LanguageInfo"":""Delta""}")
        File.WriteAllText(Path.Combine(root, "e.rlf"), "{""LanguageInfo"":""Epsilon""}")
        File.WriteAllText(Path.Combine(root, "bad.rlf"), "{")
        File.WriteAllText(Path.Combine(root, "none.rlf"), "{""Other"":1}")
        Languages.LangInfo.Clear()
        Try
            Call New LangUtils.LangUtils().GetLangFiles(root, True)
            ' The five good files come sorted by display name; LanguageName is the file name
            ' without extension and Image stays Nothing.
            Assert.Equal({"Alpha", "Beta", "Delta", "Epsilon", "Gamma"}, Languages.LangInfo.Select(Function(l) l.DisplayName).ToArray())
            Assert.Equal(Path.Combine(root, "a.rlf"), Languages.LangInfo(0).FilePath)
            Assert.Equal("a", Languages.LangInfo(0).LanguageName)
            Assert.Null(Languages.LangInfo(0).Image)
            Dim cmp As New LangInfo()
            ' Compare orders by display name: Gamma against Alpha gives 1, the reverse -1, and an
            ' entry against itself 0.
            Assert.Equal({1, -1, 0}, {cmp.Compare(Languages.LangInfo(4), Languages.LangInfo(0)), cmp.Compare(Languages.LangInfo(0), Languages.LangInfo(4)), cmp.Compare(Languages.LangInfo(1), Languages.LangInfo(1))})
            ' A missing folder makes GetLangFiles throw.
            Assert.ThrowsAny(Of Exception)(Sub() Call New LangUtils.LangUtils().GetLangFiles(Path.Combine(root, "none")))
            ' Initilize reads the folder beside the program, here the test runner's, which has none.
            Languages.LangInfo.Clear()
            Languages.Initilize()
            Assert.Empty(Languages.LangInfo)
        Finally
            ' LangInfo is shared, so it is emptied again for other tests.
            Languages.LangInfo.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub FontsFollowALanguageChangeAfterTheirFirstUse()
        Try
            ' Font12 is made on first use and follows a later change: French gives Microsoft Sans
            ' Serif, Arabic Calibri at 9 points.
            ChangeTo("French")
            Assert.Equal("Microsoft Sans Serif", Fonts.Font12.OriginalFontName)
            ChangeTo("Arabic")
            Assert.Equal("Calibri", Fonts.Font12.OriginalFontName)
            Assert.Equal(9.0F, Fonts.Font12.SizeInPoints)
            Assert.Equal(GraphicsUnit.Pixel, Fonts.FixedFont12.Unit)
            ChangeTo("English")
        Finally
            Reset()
        End Try
    End Sub

End Class
