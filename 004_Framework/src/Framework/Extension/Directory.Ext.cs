using System;
using System.Collections.Concurrent;
using System.IO;
using System.Runtime.CompilerServices;
using Framework.NativeMethod;
using Framework.Utility;

#pragma warning disable 618

namespace Framework.Extension {
    public static class DirectoryExt {
        /// <summary>
        /// <para>quickly moves the source directory to the target directory. Exceptions are ignored.</para>
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Move(string strSrcDir, string strDestDir) {
            // Copy logs rather than throws, so its result tells whether every file was copied; the
            // source tree is deleted only then, and kept after a failed copy. A missing source does
            // nothing.
            if (Directory.Exists(strSrcDir) && Copy(strSrcDir, strDestDir)) {
                try {
                    Directory.Delete(strSrcDir, true);
                }
                catch (Exception ex) {
                    Log.W(ex);
                }
            }
        }

        /// <summary>
        /// <para>quickly copies the source directory to the target directory. Exceptions are ignored.</para>
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool Copy(string strSrcDir, string strDestDir) {
            // Catches what the recursive overload lets escape, such as an error while listing
            // subdirectories. Returns whether the whole tree was copied.
            try {
                return Copy(new DirectoryInfo(strSrcDir), new DirectoryInfo(strDestDir));
            }
            catch (Exception ex) {
                Log.W(ex);
                return false;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool Copy(this DirectoryInfo diSrcDir, DirectoryInfo diDestDir) {
            var copied = true;
            try {
                // A missing source returns here, before the subdirectory step runs.
                if (!diSrcDir.Exists) return false;
                if (!diDestDir.Exists) diDestDir.Create();
                // Files already in the destination are overwritten.
                diSrcDir.GetFiles().ForEach(info
                    => info.CopyTo(Path.Combine(diDestDir.FullName, info.Name), true));
            }
            catch (Exception ex) {
                Log.W(ex);
                copied = false;
            }

            // This step sits outside the try, so subdirectories are still copied after a logged
            // failure in the file step. Each nested call has its own try; a failure in any of them
            // makes the result false.
            diSrcDir.GetDirectories().ForEach(info
                => copied &= Copy(info, new DirectoryInfo(Path.Combine(diDestDir.FullName, info.Name))));
            return copied;
        }
    }
}
