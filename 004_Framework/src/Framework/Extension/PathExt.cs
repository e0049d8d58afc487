/*
 * Builds and cleans file-system paths and opens Explorer windows. GetValidPathname cleans up a raw
 * path string and uses RelativeTo to split off its drive root. The GetValidPath overloads and
 * PathExists all run through that cleanup, then step down to the four-argument GetValidPath, which
 * picks a name that is not yet taken. GetTempFilePath makes fresh temporary names, and
 * OpenFolderAndSelectFilesEx hands shell item ids to the Windows shell. Every literal format and
 * separator comes from GetResourceString by numeric id.
 */
namespace Framework.Extension
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using Framework;
    using Framework.NativeMethod;
    using Framework.Utility;
    using Localization;
    using System.Runtime.InteropServices;
    
    public static class PathExt
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToExplorerParameter(this string str, bool select = false) {
            // The format from id 6626 gets a double-quote char as {0} and the path as {1}. {2} is
            // the id 6654 string when select is true, and empty otherwise.
            return string.Format(GetResourceString(6626), '"', str, select ? GetResourceString(6654) : string.Empty);
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void OpenFolderAndSelectFilesEx(this string folderOrFile, params string[] filesToSelect) {
            // A path that is neither a folder nor a file makes this method do nothing.
            if (!(Directory.Exists(folderOrFile) || File.Exists(folderOrFile)))
            {
                return;
            }
            var folderPidl = NativeMethods.ILCreateFromPath(folderOrFile);
            // Only files that exist get an id, so the array can be shorter than filesToSelect, or
            // empty.
            var filePidls = filesToSelect.Where(new Func<string, bool>(File.Exists)).Select(new Func<string, IntPtr>(NativeMethods.ILCreateFromPath)).ToArray<IntPtr>();
            try
            {
                try
                {
                    if (Directory.Exists(folderOrFile))
                    {
                        // With nothing to select, a count of 1 and a single zero pointer are
                        // passed rather than an empty array.
                        if (filePidls.Length == 0)
                        {
                            NativeMethods.SHOpenFolderAndSelectItems(folderPidl, 1, new IntPtr[] { IntPtr.Zero }, NativeMethods.OpenFolderAndSelectItems.None);
                        }
                        else
                        {
                            NativeMethods.SHOpenFolderAndSelectItems(folderPidl, checked((uint) filePidls.Length), filePidls, NativeMethods.OpenFolderAndSelectItems.None);
                        }
                    }
                    else if (File.Exists(folderOrFile))
                    {
                        // For a file, the count is 0 and the array is null, so the shell picks the
                        // item from folderPidl itself.
                        NativeMethods.SHOpenFolderAndSelectItems(folderPidl, 0, null, NativeMethods.OpenFolderAndSelectItems.None);
                    }
                }
                catch
                {
                }
            }
            finally
            {
                // Every id created above is freed here, including when the shell call throws;
                // those exceptions are swallowed by the empty catch.
                Marshal.FreeCoTaskMem(folderPidl);
                IEnumerableExt.ForEach<IntPtr>(filePidls, new Action<IntPtr>(Marshal.FreeCoTaskMem));
            }
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetValidPath(this string path, string[] existsPaths = null) {
            path = path.GetValidPathname();
            return GetValidPath(Path.GetDirectoryName(path), Path.GetFileName(path), existsPaths);
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string PathExists(this string path, string[] existsPaths = null) {
            path = path.GetValidPathname();
            return GetValidPath(Path.GetDirectoryName(path), Path.GetFileName(path), existsPaths);
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetValidPath(this string dir, string name, string[] existsPaths = null) {
            name = name.GetValidPathname();
            return GetValidPath(dir, Path.GetFileNameWithoutExtension(name), Path.GetExtension(name), existsPaths);
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetValidPath(this string dir, string name, string ext, string[] existsPaths = null) {
            string valid;
            try
            {
                dir = dir.GetValidPathname();
                name = name.GetValidPathname();
                ext = ext.GetValidPathname();
                if (!string.IsNullOrEmpty(ext))
                {
                    ext = ext.Trim();
                    // An extension without the id 6674 prefix gets that prefix added, so "txt" and
                    // its prefixed form end up the same.
                    if (!ext.StartsWith(GetResourceString(6674)))
                    {
                        ext = GetResourceString(6674) + ext;
                    }
                }
                // Drops the extension from name when it matches ext (ignoring case), so it does
                // not appear twice.
                if (Path.HasExtension(name) && string.Equals(Path.GetExtension(name), ext, StringComparison.OrdinalIgnoreCase))
                {
                    name = Path.GetFileNameWithoutExtension(name);
                }
                valid = Path.Combine(dir, string.Format(GetResourceString(6680), name, ext));
                // Only existing files and entries of existsPaths (exact, case-sensitive match)
                // count as taken; a directory with the same name does not. Suffixes start at 1: if
                // the base name and suffix 1 are taken, index reaches 1 and suffix 2 is tried.
                for (int index = 0; index < int.MaxValue && (File.Exists(valid) || (existsPaths != null && existsPaths.Contains<string>(valid))); index++)
                {
                    valid = Path.Combine(dir, string.Format(GetResourceString(6696), name, ext, index + 1));
                }
            }
            catch (Exception exception)
            {
                Log.W(new object[] { exception });
                // On any failure, the logged path is the unsuffixed one, built from whatever dir,
                // name and ext held at that moment.
                valid = Path.Combine(dir, string.Format(GetResourceString(6680), name, ext));
            }
            return valid;
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetValidPathname(this string str) {
            string result;
            try {
                // Null, empty and all-whitespace input all give an empty string.
                if (string.IsNullOrEmpty(str)) {
                    result = string.Empty;
                } else {
                    str = str.Trim();
                    if (string.IsNullOrEmpty(str)) {
                        result = string.Empty;
                    } else {
                        str = str.Replace('/', Path.DirectorySeparatorChar);
                        string separator = new string(Path.DirectorySeparatorChar, 1);
                        // The root is the text before the first volume separator plus that
                        // separator. It is kept only when followed by a directory separator.
                        // Example: "a/b" becomes "a\b", the root test fails, root is empty, and
                        // RelativeTo returns the string unchanged.
                        string root = str.Split(new char[] { Path.VolumeSeparatorChar })[0] + Path.VolumeSeparatorChar;
                        if (!str.StartsWith(root + separator)) {
                            root = string.Empty;
                        }
                        string relative = str.RelativeTo(root, GetResourceString(6724));
                        if (string.IsNullOrEmpty(relative)) {
                            relative = string.Empty;
                        } else {
                            // Each part is split on invalid file-name characters and rejoined with
                            // the id 8130 string, so every invalid character is replaced by that
                            // string.
                            relative = string.Join(separator, relative.Split(new char[] { Path.DirectorySeparatorChar })
                                .Select(s => string.Join(GetResourceString(8130), s.Split(Path.GetInvalidFileNameChars())))
                                .ToArray());
                        }
                        result = string.IsNullOrEmpty(root) ? relative : root + separator + relative;
                    }
                }
            } catch (Exception exception)
            {
                Log.W(new object[] { exception });
                // The fallback is the trimmed string with its slashes already converted.
                result = str;
            }
            return result;
        }
        
        /// <summary>
        /// Gets A random Path by temp folder
        /// </summary>
        /// <returns>The temp file path.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetTempFilePath() {
            return GetTempFilePath(null);
        }
        
        /// <summary>
        /// Gets A random Path by temp folder with extension
        /// </summary>
        /// <returns>The temp file path.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetTempFilePath(this string ext) {
            string path;
            // New GUID names are drawn until none clashes with an existing file or folder.
            do {
                string extension;
                if (string.IsNullOrEmpty(ext)) {
                    // Null or empty ext uses the id 6756 string as the whole extension.
                    extension = GetResourceString(6756);
                } else if (ext.StartsWith(GetResourceString(6674))) {
                    extension = ext;
                } else {
                    extension = GetResourceString(6674) + ext;
                }
                path = Path.Combine(Path.GetTempPath(), string.Format(GetResourceString(6730), Guid.NewGuid(), extension));
            } while (File.Exists(path) || Directory.Exists(path));
            return path;
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string RelativeTo(this string strSrc, string strDest, string separator = @"\") {
            if (string.IsNullOrEmpty(strDest)) {
                // With no destination the source comes back unchanged, and null becomes an empty
                // string.
                return strSrc ?? string.Empty;
            }
            var srcParts = strSrc.Split(GetResourceString(6768).ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            var destParts = strDest.Split(GetResourceString(6768).ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // Parts are compared by position, ignoring case, and the matching pairs are removed up
            // to the first part that differs.
            for (int index = 0; index < Math.Min(srcParts.Length, destParts.Length); index++) {
                if (string.Equals(srcParts[index], destParts[index], StringComparison.OrdinalIgnoreCase)) {
                    srcParts[index] = null;
                    destParts[index] = null;
                } else {
                    break;
                }
            }
            string partSeparator = GetResourceString(6724);
            // string.Join writes the nulled entries as empty text, and the re-split with
            // RemoveEmptyEntries drops them, leaving only the parts after the shared prefix.
            srcParts = string.Join(partSeparator, srcParts).Split(partSeparator.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            destParts = string.Join(partSeparator, destParts).Split(partSeparator.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // Adds one id 6776 string for each leftover destination part, then the leftover source
            // parts. Example: src [a,b,c] and dest [a,x] give 6776, b, c.
            return string.Join(separator, Enumerable.Repeat(GetResourceString(6776), destParts.Length).Concat(srcParts).ToArray());
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static string GetResourceString(int id) {
            // All format strings, separators and prefixes in this class are fetched here at call
            // time rather than stored.
            return StringLookup.GetString(id);
        }
    }
}
