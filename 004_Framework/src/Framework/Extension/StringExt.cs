using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Framework.Extension
{
    /// <summary>
    /// String Extension
    /// </summary>
    public static class StringExt
    {
        /// <summary>
        /// Ellipsis characters
        /// </summary>
        public const string EllipsisChars = "...";

        /// <summary>
        /// Eval Run time code gereration functor
        /// </summary>
        private static readonly object EvalFunctor;

        private static readonly Regex InvalidXmlCharsRegex;

        private static readonly Regex InvalidPathCharsRegex;

        private static readonly Regex InvalidFilenameCharsRegex;

        private static readonly Regex PreviousWordRegex;

        private static readonly Regex NextWordRegex;

        /// <summary>
        /// The ellipsis text format display.
        /// </summary>
        [Flags]
        public enum EllipsisFormat
        {
            /// <summary>
            /// Middle is End | Start (3), so "Middle set" means both bits are set, while any bit of
            /// it means End or Start is set. Path and Word only modify End, Start or Middle.
            /// </summary>
            None = 0,
            End = 1,
            Start = 2,
            Middle = 3,
            Path = 4,
            Word = 8
        }

        #region Ctor
        /// <summary>
        /// Each Regex is built once here and marked Compiled, so later calls only pay for matching.
        /// </summary>
        static StringExt()
        {
            // Matches every character that is not a word character, '.', '@' or '-', so spaces and
            // other punctuation are replaced as well.
            InvalidXmlCharsRegex = new Regex(@"[^\w\.@-]", RegexOptions.Compiled);
            InvalidPathCharsRegex = new Regex("[" + Regex.Escape(new string(Path.GetInvalidPathChars())) + "]", RegexOptions.Compiled);
            InvalidFilenameCharsRegex = new Regex("[" + Regex.Escape(new string(Path.GetInvalidFileNameChars())) + "]", RegexOptions.Compiled);
            PreviousWordRegex = new Regex(LookupString(6902), RegexOptions.Compiled);
            // Alternatives are tried left to right at each position: a capitalised word, then a
            // run of two or more capitals, then digits, then a lowercase run.
            NextWordRegex = new Regex(@"[A-Z][a-z]+|[A-Z]{2,}|[0-9]+|[a-z]+", RegexOptions.Compiled);

            using (var provider = CodeDomProvider.CreateProvider("CSharp"))
            {
                var parameters = new CompilerParameters { GenerateInMemory = true };
                parameters.ReferencedAssemblies.Add(typeof(StringExt).Assembly.Location);
                EvalFunctor = Activator.CreateInstance(provider.CompileAssemblyFromSource(parameters, @"using System;
using Framework.Extension;
namespace Framework.Extension
{
   public class EvalClass 
   {
      public object Eval(string statement) { return RuntimeExt.InvokeMethod(statement, typeof(EvalClass).GetType().Assembly); }
   }
}").CompiledAssembly.GetType("Framework.Extension.EvalClass"));
            }
        }
        #endregion

        /// <summary>
        /// Evaluate the specified run time code.
        /// </summary>
        /// <param name="statement">
        /// The executable run time code.
        /// </param>
        /// <returns>
        /// The object of returned result from invoked method.
        /// </returns>
        public static object Eval(this string statement)
        {
            object obj = null;

            // Returns null for a null, empty or whitespace-only statement, or when no functor is
            // available.
            if (EvalFunctor != null && !string.IsNullOrEmpty(statement) && !string.IsNullOrEmpty(statement.Trim()))
            {
                obj = RuntimeExt.InvokeMethod("Eval", EvalFunctor, new object[] { statement });
            }

            return obj;
        }

        #region Replace InvalidXmlChars
        /// <summary>
        /// Return a new copy of the original string with all invalid Xml characters removed.
        /// </summary>
        /// <param name="txt">
        /// The invalid xheck string.
        /// </param>
        /// <param name="replacement">
        /// The replacement string which will replace the invalid xheck string.
        /// </param>
        /// <returns>
        /// A new copy of the original string with all invalid Xml characters removed.
        /// </returns>
        public static string ReplaceInvalidXmlChars(this string txt, string replacement = "")
        {
            // Each matching character is replaced on its own, so "a b" with "_" gives "a_b". A
            // null txt makes Regex.Replace throw ArgumentNullException.
            return InvalidXmlCharsRegex.Replace(txt, replacement);
        }
        #endregion

        #region Replace InvalidPathChars
        /// <summary>
        /// Return a new copy of the original string with all invalid path characters removed.
        /// </summary>
        /// <param name="txt">
        /// The invalid path check string.
        /// </param>
        /// <param name="replacement">
        /// The replacement string which will replace the invalid path check string.
        /// </param>
        /// <returns>
        /// A new copy of the original string with all invalid path characters removed.
        /// </returns>
        public static string ReplaceInvalidPathChars(this string txt, string replacement = "")
        {
            // Each invalid character is replaced separately: "a||b" with "_" gives "a__b".
            return InvalidPathCharsRegex.Replace(txt, replacement);
        }
        #endregion

        #region Replace InvalidFilenameChars
        /// <summary>
        /// Return a new copy of the original string with all invalid filename characters removed.
        /// </summary>
        /// <param name="txt">
        /// The invalid filename check string.
        /// </param>
        /// <param name="replacement">
        /// The replacement string which will replace the invalid filename check string.
        /// </param>
        /// <returns>
        /// A new copy of the original string with all invalid filename characters removed.
        /// </returns>
        public static string ReplaceInvalidFilenameChars(this string txt, string replacement = "")
        {
            return InvalidFilenameCharsRegex.Replace(txt, replacement);
        }
        #endregion

        #region Get Ellipsis Text
        /// <summary>
        /// Get the ellipsis text item.
        /// </summary>
        /// <param name="text">
        /// The text item.
        /// </param>
        /// <param name="control">
        /// To determine the ellipsis format for string overflow to base control width.
        /// </param>
        /// <param name="options">
        /// The ellipsis text format display.
        /// </param>
        /// <returns>
        /// The ellipsis text as string.
        /// </returns>
        public static string GetEllipsisText(this string text, Control control, EllipsisFormat options)
        {
            if (text == null)
            {
                return null;
            }

            if (string.IsNullOrEmpty(text))
            {
                return text;
            }

            // Neither End nor Start is set, so there is nothing to shorten. This check comes
            // before the control check, so a null control is accepted here.
            if ((EllipsisFormat.Middle & options) == 0)
            {
                return text;
            }

            if (control == null)
            {
                throw new ArgumentNullException(LookupString(4182));
            }

            using (var g = control.CreateGraphics())
            {
                var size = g.MeasureString(text, control.Font);
                // Text that already fits is returned untouched and never split into path parts.
                if (size.Width <= control.Width)
                {
                    return text;
                }

                var root = "";
                var body = text;
                var file = "";
                var path = (EllipsisFormat.Path & options) > 0;
                if (path)
                {
                    // For "C:\a\b\c.txt": root is "C:\", body is "a\b" and file is "c.txt". Only
                    // body is shortened, and root and file are added back to each candidate.
                    root = Path.GetPathRoot(text);
                    body = Path.GetDirectoryName(text).Substring(root.Length);
                    file = Path.GetFileName(text);
                }

                // Binary search on the number of body characters to keep. fitLength is the largest
                // count known to fit, and step halves rounding up, e.g. 10, 5, 3, 2, 1.
                var fitLength = 0;
                var step = body.Length;
                var fitText = "";

                while (step > 1)
                {
                    step -= step / 2;
                    var startIndex = fitLength + step;
                    var endIndex = body.Length;
                    // Keeping more characters than body has is impossible, so this step is skipped
                    // and the next, smaller step is tried.
                    if (startIndex > endIndex)
                    {
                        continue;
                    }

                    // Keep the count split across both ends. For body length 20 and 7 kept:
                    // startIndex 4, endIndex 17, giving 4 leading and 3 trailing characters.
                    if ((EllipsisFormat.Middle & options) == EllipsisFormat.Middle)
                    {
                        endIndex -= startIndex / 2;
                        startIndex -= startIndex / 2;
                    }
                    else if ((EllipsisFormat.Start & options) != 0)
                    {
                        endIndex -= startIndex;
                        startIndex = 0;
                    }

                    if ((EllipsisFormat.Word & options) != 0)
                    {
                        // Middle sets End as well, so both word adjustments apply to it. This one
                        // pulls the cut back by the length of the PreviousWordRegex match inside
                        // the kept prefix.
                        if ((EllipsisFormat.End & options) != 0)
                        {
                            startIndex -= PreviousWordRegex.Match(body, 0, startIndex).Length;
                        }

                        if ((EllipsisFormat.Start & options) != 0)
                        {
                            // Pushes the cut forward by the length of the first NextWordRegex
                            // match at or after endIndex.
                            endIndex += NextWordRegex.Match(body, endIndex).Length;
                        }
                    }

                    var candidate = body.Substring(0, startIndex) + LookupString(7166) + body.Substring(endIndex);
                    if (path)
                    {
                        candidate = Path.Combine(Path.Combine(root, candidate), file);
                    }

                    size = g.MeasureString(candidate, control.Font);
                    // Only a candidate that fits grows fitLength, so fitText is always the last
                    // candidate that fitted.
                    if (size.Width <= control.Width)
                    {
                        fitLength += step;
                        fitText = candidate;
                    }
                }

                // No candidate fitted, including when body has fewer than two characters and the
                // loop never ran.
                if (fitLength == 0)
                {
                    if (!path)
                    {
                        return LookupString(7166);
                    }

                    // With no root and no directory, the bare file name is returned even if it is
                    // too wide.
                    if (root.Length == 0 && body.Length == 0)
                    {
                        return file;
                    }

                    fitText = Path.Combine(Path.Combine(root, LookupString(7166)), file);
                    size = g.MeasureString(fitText, control.Font);
                    // Root plus ellipsis plus file is still too wide, so the root is dropped as
                    // well.
                    if (size.Width > control.Width)
                    {
                        fitText = Path.Combine(LookupString(7166), file);
                    }
                }

                return fitText;
            }
        }
        #endregion

        #region Get Ellipsis Text
        /// <summary>
        /// Get the ellipsis text item.
        /// </summary>
        /// <param name="text">
        /// The text item.
        /// </param>
        /// <param name="font">
        /// To determine the ellipsis format for string overflow to base font width.
        /// </param>
        /// <param name="width">
        /// The base width for string overflow.
        /// </param>
        /// <param name="options">
        /// The ellipsis text format display.
        /// </param>
        /// <returns>
        /// The ellipsis text as string.
        /// </returns>
        public static string GetEllipsisText(this string text, Font font, float width, EllipsisFormat options)
        {
            if (text == null)
            {
                return null;
            }

            if (string.IsNullOrEmpty(text))
            {
                return text;
            }

            if ((EllipsisFormat.Middle & options) == 0)
            {
                return text;
            }

            // Measures against the screen's device context, so no control is needed and width is
            // supplied by the caller. The rest of this overload follows the Control overload step
            // for step.
            using (var g = Graphics.FromHwnd(IntPtr.Zero))
            {
                var size = g.MeasureString(text, font);
                if (size.Width <= width)
                {
                    return text;
                }

                var root = "";
                var body = text;
                var file = "";
                var path = (EllipsisFormat.Path & options) > 0;
                if (path)
                {
                    root = Path.GetPathRoot(text);
                    body = Path.GetDirectoryName(text).Substring(root.Length);
                    file = Path.GetFileName(text);
                }

                var fitLength = 0;
                var step = body.Length;
                var fitText = "";

                while (step > 1)
                {
                    step -= step / 2;
                    var startIndex = fitLength + step;
                    var endIndex = body.Length;
                    if (startIndex > endIndex)
                    {
                        continue;
                    }

                    if ((EllipsisFormat.Middle & options) == EllipsisFormat.Middle)
                    {
                        endIndex -= startIndex / 2;
                        startIndex -= startIndex / 2;
                    }
                    else if ((EllipsisFormat.Start & options) != 0)
                    {
                        endIndex -= startIndex;
                        startIndex = 0;
                    }

                    if ((EllipsisFormat.Word & options) != 0)
                    {
                        if ((EllipsisFormat.End & options) != 0)
                        {
                            startIndex -= PreviousWordRegex.Match(body, 0, startIndex).Length;
                        }

                        if ((EllipsisFormat.Start & options) != 0)
                        {
                            endIndex += NextWordRegex.Match(body, endIndex).Length;
                        }
                    }

                    var candidate = body.Substring(0, startIndex) + LookupString(7166) + body.Substring(endIndex);
                    if (path)
                    {
                        candidate = Path.Combine(Path.Combine(root, candidate), file);
                    }

                    size = g.MeasureString(candidate, font);
                    if (size.Width <= width)
                    {
                        fitLength += step;
                        fitText = candidate;
                    }
                }

                if (fitLength == 0)
                {
                    if (!path)
                    {
                        return LookupString(7166);
                    }

                    if (root.Length == 0 && body.Length == 0)
                    {
                        return file;
                    }

                    fitText = Path.Combine(Path.Combine(root, LookupString(7166)), file);
                    size = g.MeasureString(fitText, font);
                    if (size.Width > width)
                    {
                        fitText = Path.Combine(LookupString(7166), file);
                    }
                }

                return fitText;
            }
        }
        #endregion

        /// <summary>
        /// The command line split.
        /// </summary>
        /// <param name="commandLine">
        /// The command line source.
        /// </param>
        /// <param name="delimiter">
        /// The delimiter @args.
        /// </param>
        /// <param name="quote">
        /// The @args.
        /// </param>
        /// <returns>
        /// The string if execute successfully, otherwise null.
        /// </returns>
        public static string[] CommandLineToArgs(this string commandLine, char delimiter = ' ', char quote = '"')
        {
            // Captured by the predicate and toggled as characters are visited. This only works
            // because Split is walked once, in order; ToArray forces that.
            var inQuotes = false;
            return Split(commandLine,
                c =>
                {
                    if (c == quote)
                    {
                        inQuotes = !inQuotes;
                    }

                    // A delimiter inside quotes does not split, so 'a "b c" d' gives a, "b c" and
                    // d, and the outer quotes are then trimmed to leave b c.
                    return !inQuotes && c == delimiter;
                })
                .Select(arg => arg.Trim().TrimMatchingQuotes(quote))
                .Where(arg => !string.IsNullOrEmpty(arg))
                .ToArray();
        }

        /// <summary>
        /// Split the string at every character matching the predicate.
        /// </summary>
        /// <param name="str">
        /// The source string.
        /// </param>
        /// <param name="predicate">
        /// The split condition.
        /// </param>
        /// <returns>
        /// The split pieces.
        /// </returns>
        public static IEnumerable<string> Split(this string str, Func<char, bool> predicate)
        {
            // A null or empty string yields no pieces at all. Otherwise n matches yield n+1
            // pieces, including empty ones: "a,,b" split on ',' gives "a", "" and "b".
            if (string.IsNullOrEmpty(str))
            {
                yield break;
            }

            var nextPiece = 0;
            for (var c = 0; c < str.Length; c++)
            {
                if (predicate(str[c]))
                {
                    yield return str.Substring(nextPiece, c - nextPiece);
                    nextPiece = c + 1;
                }
            }

            yield return str.Substring(nextPiece);
        }

        #region trim matching quotes
        /// <summary>
        /// Remove quotes from a string if the string
        /// starts and ends with a matching quote.
        /// </summary>
        /// <param name="str">
        /// The unquoted string.
        /// </param>
        /// <param name="quote">
        /// The @quote.
        /// </param>
        /// <returns>
        /// The <see cref="string"/>.
        /// </returns>
        public static string TrimMatchingQuotes(this string str, char quote = '"')
        {
            if (string.IsNullOrEmpty(str))
            {
                return string.Empty;
            }

            // A single quote character is left alone. Only one outer pair is removed, so '""x""'
            // becomes '"x"'.
            if (str.Length >= 2 && str[0] == quote && str[str.Length - 1] == quote)
            {
                return str.Substring(1, str.Length - 2);
            }

            return str;
        }
        #endregion

        /// <summary>
        /// The open url.
        /// </summary>
        public static void OpenUrl(this string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                return;
            }

            // Outer quotes are removed first. Any double quote left inside is percent-encoded as
            // %22, so no raw double quote reaches the command line built below.
            url = LookupString(7176) + url.TrimMatchingQuotes().Replace("\"", "%22") + LookupString(7176);

            string name = null;

            // Each registry source sits in its own try, so a failure falls through to the next
            // source. Convert.ToString turns a missing value into an empty string, which also
            // falls through.
            try
            {
                using (var key = Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\Shell\\Associations\\UrlAssociations\\http\\UserChoice"))
                {
                    if (key != null)
                    {
                        using (var command = Registry.ClassesRoot.OpenSubKey(Convert.ToString(key.GetValue(LookupString(7340))) + LookupString(7356)))
                        {
                            if (command != null)
                            {
                                // GetValue(null) reads the key's default value.
                                name = Convert.ToString(command.GetValue(null));
                            }
                        }
                    }
                }
            }
            catch
            {
                name = null;
            }

            if (string.IsNullOrEmpty(name))
            {
                try
                {
                    using (var key = Registry.ClassesRoot.OpenSubKey(LookupString(7398)))
                    {
                        if (key != null)
                        {
                            name = Convert.ToString(key.GetValue(null));
                        }
                    }
                }
                catch
                {
                    name = null;
                }
            }

            if (string.IsNullOrEmpty(name))
            {
                try
                {
                    using (var key = Registry.CurrentUser.OpenSubKey(LookupString(7448)))
                    {
                        if (key != null)
                        {
                            name = Convert.ToString(key.GetValue(null));
                        }
                    }
                }
                catch
                {
                    name = null;
                }
            }

            // With no command found, the URL is handed to the shell.
            if (string.IsNullOrEmpty(name))
            {
                Process.Start(url);
                return;
            }

            // The first argument is the executable and the rest are its arguments.
            var args = name.CommandLineToArgs();
            if (args == null || args.Length == 0)
            {
                Process.Start(url);
                return;
            }

            var cmd = string.Join(LookupString(1756), args.Skip(1).ToArray());
            // The URL is substituted for the first placeholder form found. If neither form is
            // present, it is appended as a new argument.
            if (cmd.Contains(LookupString(7584)))
            {
                cmd = cmd.Replace(LookupString(7584), url);
            }
            else if (cmd.Contains(LookupString(7596)))
            {
                cmd = cmd.Replace(LookupString(7596), url);
            }
            else
            {
                cmd = cmd + LookupString(1756) + url;
            }

            Process.Start(args[0], cmd);
        }

        /// <summary>
        /// Method used to check if certain string contains the specified value.
        /// </summary>
        /// <param name="str">
        /// The str.
        /// </param>
        /// <param name="value">
        /// The value.
        /// </param>
        /// <param name="comparisonType">
        /// The comparison type.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public static bool Contains(this string str, string value, StringComparison comparisonType)
        {
            // A null str gives false. A null value makes IndexOf throw ArgumentNullException.
            return str != null && str.IndexOf(value, comparisonType) >= 0;
        }

        #region SplitWord
        /// <summary>
        /// Split words to a string contains all split symbols, camel cased.
        /// </summary>
        /// <param name="str">
        /// The camel case string to be split.
        /// </param>
        /// <returns>
        /// String of split words, e.g. CamelCase -> Camel Case
        /// </returns>
        /// <example>
        /// <code>
        /// string newString = "CamelCase".SplitWord();
        /// </code>
        /// </example>
        public static string SplitWord(this string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                return string.Empty;
            }

            // Any character above 127 returns the string unsplit.
            if (str.Any(c => c > 127))
            {
                return str;
            }

            return string.Join(LookupString(1756), str.Aggregate(new string[0], AccumulateWord));
        }

        private static string[] AccumulateWord(string[] strings, char c)
        {
            // A new word starts at an uppercase letter that follows a non-uppercase character.
            // Capital runs stay together, so "CamelCase" gives Camel and Case, and "myHTTPServer"
            // gives my and HTTPServer.
            if (IEnumerableExt.IsNullOrEmpty(strings) || (char.IsUpper(c) && !char.IsUpper(strings.Last().Last())))
            {
                return strings.AddTail(new string(c, 1)).ToArray();
            }

            return strings.Take(strings.Length - 1).AddTail(strings.Last() + c.ToString()).ToArray();
        }
        #endregion

        #region IsCharDBC
        /// <summary>
        /// Determine whether is DBC case for single-byte character.
        /// </summary>
        /// <param name="c">
        /// The selected character referred to Unicode code.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>, if returned true, will be a single-byte reachable character.
        /// If through, possible is be a double-byte character! 
        /// </returns>
        public static bool IsCharDBC(this char c)
        {
            // True only for U+FF01 to U+FF5E (both bounds exclusive), the full-width forms of
            // ASCII 33 to 126.
            return c > 65280 && c < 65375;
        }
        #endregion

        #region ToSBC
        /// <summary>
        /// Helper method used to convert all of the half-width characters to full-width (SBC) characters.
        /// </summary>
        /// <param name="input">
        /// The input.
        /// </param>
        /// <returns>
        /// The <see cref="string"/>.
        /// </returns>
        public static string ToSBC(this string input)
        {
            // input must not be null. ToCharArray throws on null.
            var c = input.ToCharArray();
            for (var i = 0; i < c.Length; i++)
            {
                if (c[i] == ' ')
                {
                    // Space maps to U+3000, the ideographic space, rather than using the 65248
                    // offset.
                    c[i] = '\u3000';
                    continue;
                }

                if (c[i] < 127)
                {
                    // Shifts into the full-width block: 'A' (65) becomes 65313 (U+FF21).
                    // Characters from 127 up are left unchanged.
                    c[i] = (char)(c[i] + 65248);
                }
            }

            return new string(c);
        }
        #endregion

        internal static string LookupString(int id)
        {
            // Every id-based string in this class is resolved here.
            return Localization.StringLookup.GetString(id);
        }
    }
}
