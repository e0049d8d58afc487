/*
 * Exercises the stream and file helpers from Framework.Extension on in-memory streams and on real
 * files under a temporary folder. The helpers cover encoding guessing, copying a stream into
 * memory or a byte array, a file lock shared by path, an overwriting move, and whole-tree
 * directory copy and move. xUnit builds a new instance for each test, so the constructor makes a
 * fresh folder and Dispose deletes it afterwards. Every file a test touches sits inside that
 * folder.
 */
using System;
using System.IO;
using System.Text;
using Framework.Extension;
using Xunit;

namespace Framework.Tests
{
    public class StreamFileTests : IDisposable
    {
        /// <summary>
        /// A new GUID per instance gives each test its own folder, so files from one test never
        /// meet another's.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

        public StreamFileTests()
        {
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            // Passing true also removes subfolders and their files, such as the copied and moved
            // trees.
            Directory.Delete(dir, true);
        }

        [Fact]
        public void GuessTextEncodingRecognisesUtf8AndGb18030()
        {
            // Repeating the sentence 20 times gives the detector a few hundred bytes, which the
            // UTF-8 and GB18030 encodings lay out differently.
            var text = string.Concat(System.Linq.Enumerable.Repeat("中文字符编码检测，这是一段较长的简体中文文本。", 20));
            var gb18030 = Encoding.GetEncoding("gb18030");

            // Comparing WebName accepts any Encoding object that names the same charset.
            Assert.Equal(Encoding.UTF8.WebName, new MemoryStream(Encoding.UTF8.GetBytes(text)).GuessTextEncoding().WebName);
            Assert.Equal(gb18030.WebName, new MemoryStream(gb18030.GetBytes(text)).GuessTextEncoding().WebName);
            // Nothing detected: the default comes back.
            Assert.Same(Encoding.Unicode, new MemoryStream().GuessTextEncoding(Encoding.Unicode));
            // The FileInfo overload reads an actual file, and a path that does not exist returns
            // the default rather than throwing.
            var file = Path.Combine(dir, "gb.txt");
            File.WriteAllBytes(file, gb18030.GetBytes(text));
            Assert.Equal(gb18030.WebName, new FileInfo(file).GuessTextEncoding().WebName);
            Assert.Same(Encoding.Unicode, new FileInfo(Path.Combine(dir, "missing")).GuessTextEncoding(Encoding.Unicode));
        }

        [Fact]
        public void ToMemoryStreamCopiesTheWholeStreamAndRestoresThePosition()
        {
            // Starting at position 1 shows the copy ignores the current position: all four bytes
            // come out, the copy is rewound to 0, and the source is put back at 1.
            var stream = new MemoryStream(new byte[] { 1, 2, 3, 4 }) { Position = 1 };
            var copy = stream.ToMemoryStream();

            Assert.Equal(new byte[] { 1, 2, 3, 4 }, copy.ToArray());
            Assert.Equal(0, copy.Position);
            Assert.Equal(1, stream.Position);
            stream.Dispose();
            // Once the source is disposed, the helper returns null instead of throwing.
            Assert.Null(stream.ToMemoryStream());
        }

        [Fact]
        public void ToBytesReadsAndClosesTheStream()
        {
            var stream = new MemoryStream(new byte[] { 1, 2, 3, 4 });

            Assert.Equal(new byte[] { 1, 2, 3, 4 }, stream.ToBytes());
            // ToBytes closes the stream it reads, so CanRead is false afterwards.
            Assert.False(stream.CanRead);
            // A count of 2 reads only the first two of the three bytes.
            Assert.Equal(new byte[] { 1, 2 }, new MemoryStream(new byte[] { 1, 2, 3 }).ToBytes(2));
        }

        [Fact]
        public void ToBytesOneByOneStopsAtTheEnd()
        {
            // Reads begin at position 1. The first call takes bytes 2 and 3, the request for 10
            // gets only the 4 that remains, and the call at the end yields an empty array.
            var stream = new MemoryStream(new byte[] { 1, 2, 3, 4 }) { Position = 1 };

            Assert.Equal(new byte[] { 2, 3 }, stream.ToBytesOneByOne(2));
            Assert.Equal(new byte[] { 4 }, stream.ToBytesOneByOne(10));
            Assert.Empty(stream.ToBytesOneByOne(3));
        }

        [Fact]
        public void FileLockIsSharedByPathUntilTheLastRelease()
        {
            var file = Path.Combine(dir, "lock.txt");
            File.WriteAllText(file, "x");
            // The string and FileInfo overloads return one stream for one path, so the lock is
            // counted. After two acquires, the first release still returns the open stream, and
            // the second returns null and closes it.
            var first = file.AcquireFileLock();
            var second = new FileInfo(file).AcquireFileLock();

            Assert.Same(first, second);
            Assert.Same(first, file.ReleaseFileLock());
            Assert.True(first.CanRead);
            Assert.Null(new FileInfo(file).ReleaseFileLock());
            Assert.False(first.CanRead);
            // An empty path and a missing file both give null.
            Assert.Null("".AcquireFileLock());
            Assert.Null(Path.Combine(dir, "missing").AcquireFileLock());
        }

        [Fact]
        public void MoveToOverwriteReplacesTheTarget()
        {
            var source = new FileInfo(Path.Combine(dir, "a.txt"));
            var target = Path.Combine(dir, "b.txt");
            File.WriteAllText(source.FullName, "new");
            File.WriteAllText(target, "old");
            source.MoveToOverwrite(target);

            Assert.Equal("new", File.ReadAllText(target));
            Assert.False(File.Exists(Path.Combine(dir, "a.txt")));
        }

        [Fact]
        public void DirectoryCopyAndMoveTakeTheWholeTree()
        {
            var source = Path.Combine(dir, "src");
            Directory.CreateDirectory(Path.Combine(source, "sub"));
            File.WriteAllText(Path.Combine(source, "a.txt"), "a");
            File.WriteAllText(Path.Combine(source, "sub", "b.txt"), "b");
            var copy = Path.Combine(dir, "copy");
            var moved = Path.Combine(dir, "moved");

            DirectoryExt.Copy(source, copy);
            // The target a.txt held open without sharing fails its copy, so the source stays.
            using (new FileStream(Path.Combine(copy, "a.txt"), FileMode.Open, FileAccess.Read, FileShare.None))
            {
                DirectoryExt.Move(source, copy);
            }
            Assert.Equal("a", File.ReadAllText(Path.Combine(source, "a.txt")));
            // Moving to a new path takes the whole tree and removes the source, and a missing
            // source does nothing.
            DirectoryExt.Move(source, moved);
            DirectoryExt.Move(Path.Combine(dir, "missing"), moved);

            Assert.Equal("b", File.ReadAllText(Path.Combine(copy, "sub", "b.txt")));
            Assert.Equal("a", File.ReadAllText(Path.Combine(moved, "a.txt")));
            Assert.Equal("b", File.ReadAllText(Path.Combine(moved, "sub", "b.txt")));
            Assert.False(Directory.Exists(source));
        }
    }
}
