/*
 * Checks the string, path and URI extensions from Framework.Extension against fixed inputs and
 * expected outputs. The areas covered are command-line and predicate splitting, quote trimming,
 * and replacing invalid characters. Also covered are camel-case splitting, full-width conversion,
 * ellipsis shortening by measured text width, and building free or cleaned paths and relative
 * paths. Each assertion pins one rule, including what the helpers return for null or empty input.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using Framework.Extension;
using Xunit;

namespace Framework.Tests
{
    public class StringPathTests
    {
        [Fact]
        public void CommandLineSplitsOutsideQuotes()
        {
            // The double space produces no empty argument, and the quotes around "b c" are removed
            // while the space inside them is kept.
            Assert.Equal(new[] { "app.exe", "b c", "d" }, "app.exe  \"b c\" d".CommandLineToArgs());
            // With ';' as separator and '\'' as quote, the quoted "b;c" stays one argument.
            Assert.Equal(new[] { "a", "b;c" }, "a;'b;c'".CommandLineToArgs(';', '\''));
            Assert.Empty("".CommandLineToArgs());
        }

        [Fact]
        public void SplitKeepsEmptyPiecesAndTrimRemovesOnePairOfQuotes()
        {
            // The two adjacent commas leave an empty piece between them, and a null string gives
            // an empty sequence.
            Assert.Equal(new[] { "a", "", "b" }, "a,,b".Split(c => c == ','));
            Assert.Empty(((string)null).Split(c => true));
            // Only the outer pair is removed, so ""x"" becomes "x" with one pair left. A lone
            // quote or an unmatched opening quote comes back unchanged, and null becomes empty.
            Assert.Equal("\"x\"", "\"\"x\"\"".TrimMatchingQuotes());
            Assert.Equal("\"", "\"".TrimMatchingQuotes());
            Assert.Equal("'a", "'a".TrimMatchingQuotes('\''));
            Assert.Equal(string.Empty, ((string)null).TrimMatchingQuotes());
        }

        [Fact]
        public void ReplaceInvalidCharactersOneByOne()
        {
            // Each bad character becomes one copy of the replacement, so the space, < and > give
            // three underscores while '.', '@' and '-' stay. Without a replacement argument, the
            // bad character is dropped.
            Assert.Equal("a_b__c.d@e-f", "a b<>c.d@e-f".ReplaceInvalidXmlChars("_"));
            Assert.Equal("a__b", "a\0\0b".ReplaceInvalidPathChars("_"));
            Assert.Equal("a_b", "a/b".ReplaceInvalidFilenameChars("_"));
            Assert.Equal("ab", "a/b".ReplaceInvalidFilenameChars());
        }

        [Fact]
        public void SplitWordJoinsCamelCaseWordsWithTheHiddenSeparator()
        {
            var separator = "[string 1756]";

            // The separator goes only where a lowercase letter meets an uppercase one, so the run
            // HTTPServer stays whole. With a trailing é, the whole string comes back unsplit.
            Assert.Equal("Camel" + separator + "Case", "CamelCase".SplitWord());
            Assert.Equal("my" + separator + "HTTPServer", "myHTTPServer".SplitWord());
            Assert.Equal("CamelCase\u00e9", "CamelCase\u00e9".SplitWord());
            Assert.Equal(string.Empty, "".SplitWord());
        }

        [Fact]
        public void FullWidthConversionAndCheck()
        {
            // Each printable ASCII character is shifted by 0xFEE0, so 'A' (0x41) becomes 0xFF21
            // and '~' (0x7E) becomes 0xFF5E. The space becomes 0x3000, while é and DEL are left as
            // they are.
            var full = "A b~".ToSBC();

            Assert.Equal("\uFF21\u3000\uFF42\uFF5E", full);
            Assert.Equal("\u00e9\u007f", "\u00e9\u007f".ToSBC());
            Assert.True(full[0].IsCharDBC());
            Assert.False(full[1].IsCharDBC());
            // 0xFF5F lies just past the shifted range, so it does not count, and neither does
            // 0x3000 or plain 'A'.
            Assert.False('\uFF5F'.IsCharDBC());
            Assert.False('A'.IsCharDBC());
        }

        [Fact]
        public void ContainsHonoursTheComparison()
        {
            Assert.True("Hello".Contains("ELL", StringComparison.OrdinalIgnoreCase));
            Assert.False("Hello".Contains("ELL", StringComparison.Ordinal));
            // A null receiver gives false rather than throwing.
            Assert.False(((string)null).Contains("a", StringComparison.Ordinal));
        }

        [Fact]
        public void EllipsisShortensOnlyWhatDoesNotFit()
        {
            var text = new string('w', 200);
            using (var font = new Font(FontFamily.GenericSansSerif, 10f))
            {
                // Text that fits is returned as is, and the None format returns the same instance
                // without measuring.
                Assert.Equal("short", "short".GetEllipsisText(font, 500f, StringExt.EllipsisFormat.End));
                Assert.Same(text, text.GetEllipsisText(font, 10f, StringExt.EllipsisFormat.None));
                // Nothing fits beside the hidden ellipsis text, so that text alone comes back.
                Assert.Equal("[string 7166]", text.GetEllipsisText(font, 1f, StringExt.EllipsisFormat.End));
                // Middle keeps text on both sides of the ellipsis, End drops the tail, and Start
                // drops the head.
                var middle = text.GetEllipsisText(font, 400f, StringExt.EllipsisFormat.Middle);
                Assert.Matches("^w+\\[string 7166\\]w+$", middle);
                var end = text.GetEllipsisText(font, 400f, StringExt.EllipsisFormat.End);
                Assert.Matches("^w+\\[string 7166\\]$", end);
                var start = text.GetEllipsisText(font, 400f, StringExt.EllipsisFormat.Start);
                Assert.Matches("^\\[string 7166\\]w+$", start);
            }
            using (var label = new System.Windows.Forms.Label { Width = 400 })
            {
                // The Label overload takes the width and font from the label.
                Assert.Matches("^w+\\[string 7166\\]$", text.GetEllipsisText(label, StringExt.EllipsisFormat.End));
            }
        }

        [Fact]
        public void ValidPathNumbersTakenNames()
        {
            var dir = Path.GetTempPath();
            var first = dir.GetValidPath("a.txt");
            // Passing the first result as already taken makes the second call move on to the next
            // name.
            var next = dir.GetValidPath("a.txt", new[] { first });

            // The name patterns are hidden strings; the code fills them and tries the next.
            Assert.Equal(Path.Combine(dir, "[string 6680]"), first);
            Assert.Equal(Path.Combine(dir, "[string 6696]"), next);
            // Given a full path, GetValidPath and PathExists return the same free path.
            Assert.Equal(first, Path.Combine(dir, "a.txt").GetValidPath());
            Assert.Equal(first, Path.Combine(dir, "a.txt").PathExists());
        }

        [Fact]
        public void ValidPathnameCleansEachSegment()
        {
            // The surrounding spaces are trimmed, \0 is replaced, and '/' separators are kept. An
            // all-blank or null input yields empty.
            Assert.Equal("a[string 8130]b/c", " a\0b/c ".GetValidPathname());
            Assert.Equal(string.Empty, "   ".GetValidPathname());
            Assert.Equal(string.Empty, ((string)null).GetValidPathname());
        }

        [Fact]
        public void RelativeToDropsTheCommonParts()
        {
            // The part separators are hidden strings; 'g' is one of the placeholder's characters.
            Assert.Equal("[string 6776]/[string 6776]/B/C/D", "AgBgCgD".RelativeTo("agxgy", "/"));
            // Only the leading parts in common, compared regardless of case, are dropped, so the
            // later c matching C does not count. Each remaining base part adds one up-step.
            Assert.Equal("[string 6776]/[string 6776]/B/C", "AgBgC".RelativeTo("agxgc", "/"));
            // An empty base returns the path unchanged.
            Assert.Equal("CgD", "CgD".RelativeTo(""));
        }

        [Fact]
        public void TempFilePathIsFreeAndInTheTempFolder()
        {
            var path = "txt".GetTempFilePath();

            Assert.Equal(Path.GetTempPath().TrimEnd('/'), Path.GetDirectoryName(path));
            Assert.False(File.Exists(path));
        }

        [Fact]
        public void ForceCanonicalKeepsEscapedSlashes()
        {
            // The %2F escapes in both the path and the query stay encoded rather than turning into
            // slashes, and a null Uri returns null.
            var uri = new Uri("http://host/a%2Fb?c%2Fd").ForceCanonical();

            Assert.Equal("/a%2Fb?c%2Fd", uri.PathAndQuery);
            Assert.Null(((Uri)null).ForceCanonical());
        }
    }
}
