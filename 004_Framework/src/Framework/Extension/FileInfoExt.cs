/*
 * Extension helpers for files. The lock methods hand a file's full path, plus the arguments for
 * opening it read-only with ReadWrite sharing, to the ReferenceCountingExt acquire and release
 * mapping helpers, so the two calls should be paired for each path. The string overloads turn a
 * path into a FileInfo first. Other helpers guess a file's text encoding with a fallback and move
 * a file, falling back to copy and delete.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

namespace Framework.Extension {
    public static class FileInfoExt {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static FileStream AcquireFileLock(this FileInfo file) {
            // Keys compare OrdinalIgnoreCase, so paths that differ only in case share one entry.
            // The array matches the FileStream(string, FileMode, FileAccess, FileShare)
            // constructor.
            return ReferenceCountingExt.AcquireMapping<string, FileStream>(file.FullName, StringComparer.OrdinalIgnoreCase, new object[] { file.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite });
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static FileStream ReleaseFileLock(this FileInfo file) {
            // Uses the same key, comparer and arguments as AcquireFileLock so that it addresses
            // the same entry.
            return ReferenceCountingExt.ReleaseMapping<string, FileStream>(file.FullName, StringComparer.OrdinalIgnoreCase, new object[] { file.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite });
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static FileStream AcquireFileLock(this string file) {
            FileStream result;
            // A null or empty path returns null instead of reaching the FileInfo constructor,
            // which throws on such input.
            if (!string.IsNullOrEmpty(file)) {
                result = new FileInfo(file).AcquireFileLock();
            } else {
                result = null;
            }
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static FileStream ReleaseFileLock(this string file) {
            FileStream result;
            if (!string.IsNullOrEmpty(file)) {
                result = new FileInfo(file).ReleaseFileLock();
            } else {
                result = null;
            }
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Encoding GuessTextEncoding(this FileInfo file) {
            return GuessTextEncoding(file, Encoding.Default);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Encoding GuessTextEncoding(this FileInfo file, Encoding defaultEncoding) {
            Encoding result;
            try {
                // Any failure to open or read the file, such as a missing file or denied access,
                // ends in the catch and returns defaultEncoding.
                using (var reader = file.OpenRead()) {
                    result = StreamExt.GuessTextEncoding(reader, defaultEncoding);
                }
            }
            catch {
                result = defaultEncoding;
            }
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void MoveToOverwrite(this FileInfo file, string destFileName) {
            try {
                file.MoveTo(destFileName);
            }
            catch {
                // If the move fails, for example because the destination exists, the file is
                // copied with overwrite. Errors from this copy propagate. The source is then
                // deleted best-effort, so a failed delete leaves both files.
                file.CopyTo(destFileName, true);
                try {
                    file.Delete();
                }
                catch {
                }
            }
        }
    }
}
