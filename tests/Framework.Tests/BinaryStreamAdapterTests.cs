/*
 * Tests for BinaryStreamAdapter, which the asserted bytes show to be big-endian. One test writes
 * values into a growable adapter and reads them back; one uses the At methods on a fixed array;
 * one checks a read-only view over part of an array until Reset, and then Close.
 */
using System;
using System.IO;
using System.Text;
using BinaryIO;
using Xunit;

namespace Framework.Tests
{
    public class BinaryStreamAdapterTests
    {
        [Fact]
        public void WritesAndReadsBigEndian()
        {
            // Built from an encoding alone, the adapter owns a growable stream, so writes extend
            // it.
            using (var adapter = new BinaryStreamAdapter(Encoding.UTF8))
            {
                adapter.WriteBoolean(true);
                adapter.WriteChar('A');
                adapter.WriteUInt16(0x0102);
                adapter.WriteInt32(-2);
                adapter.WriteUInt32(0x80000001);
                // The eight Int64 bytes fill positions 13 to 20, so the buffer lands at 21 and 22.
                adapter.WriteInt64(0x1FFFFFFFFL);
                adapter.WriteBuffer(new byte[] { 9, 8 });
                // Writes one byte starting at offset 1, the 7, at position 23, for 24 bytes in
                // all.
                adapter.WriteRange(new byte[] { 1, 7, 1 }, 1, 1);
                adapter.Rewind();

                // Big-endian layout: the char 'A' takes the two bytes 0 and 0x41, 0x0102 gives 1
                // and 2, and -2 gives FF FF FF FE.
                Assert.Equal(new byte[] { 1, 0, 0x41, 1, 2, 0xFF, 0xFF, 0xFF, 0xFE, 0x80, 0, 0, 1 }, adapter.ReadBytes(13));
                adapter.SetPosition(1);
                Assert.Equal('A', adapter.ReadChar());
                Assert.Equal(0x0102, adapter.ReadUInt16());
                Assert.Equal(-2, adapter.ReadInt32());
                Assert.Equal(0x80000001u, adapter.ReadUInt32());
                Assert.Equal(0x1FFFFFFFFL, adapter.ReadInt64());
                // After the Int64 the position is 21 of 24, leaving 9, 8 and 7.
                Assert.Equal(3, adapter.GetRemainingCount());
                Assert.Equal(new byte[] { 9, 8, 7 }, adapter.ReadBytes(3));
                adapter.SetPosition(22);
                // Asking for 4 bytes at position 22 returns only the 2 left, without throwing.
                Assert.Equal(new byte[] { 8, 7 }, adapter.ReadBytes(4));
                Assert.False(adapter.HasRemaining());
                Assert.False(adapter.HasMoreData());
            }
        }

        [Fact]
        public void AtMethodsLeaveThePositionAlone()
        {
            // Wrapping a caller's array gives a fixed-length adapter: At writes work, but a plain
            // WriteBoolean throws NotSupportedException.
            var adapter = new BinaryStreamAdapter(new byte[18], Encoding.UTF8);
            adapter.SetPosition(3);
            adapter.WriteByteAt(0, 7);
            adapter.WriteCharAt(1, 'B');
            adapter.WriteUInt16At(4, 0xABCD);
            adapter.WriteUInt32At(6, 0x01020304);
            // The At calls write by absolute offset and leave the position at 3; -1 fills bytes 10
            // to 17, the end of the 18-byte array.
            adapter.WriteInt64At(10, -1L);

            Assert.Equal(3, adapter.GetPosition());
            Assert.Equal(7, adapter.ReadByteAt(0));
            Assert.Equal('B', adapter.ReadCharAt(1));
            Assert.Equal(0xABCD, adapter.ReadUInt16At(4));
            Assert.Equal(3, adapter.GetPosition());
            adapter.SetPosition(6);
            // Reads back the four bytes the UInt32 write put at 6, then the eight at 10.
            Assert.Equal(0x01020304, adapter.ReadInt32());
            Assert.Equal(-1L, adapter.ReadInt64());
            Assert.Equal(18, adapter.GetLength());
            Assert.Throws<NotSupportedException>(() => adapter.WriteBoolean(true));
        }

        [Fact]
        public void ArrayViewsAreReadOnlyUntilReset()
        {
            // A view of bytes 1 and 2 (5 and 6): reading past the view throws OverflowException,
            // and writes throw until Reset.
            var adapter = new BinaryStreamAdapter(new byte[] { 0, 5, 6, 0 }, 1, 2);

            Assert.Equal(5, adapter.ReadByte());
            // The byte 6 reads as true.
            Assert.True(adapter.ReadBoolean());
            Assert.Throws<OverflowException>(() => adapter.ReadByte());
            Assert.Throws<NotSupportedException>(() => adapter.WriteByte(1));
            Assert.Throws<ArgumentOutOfRangeException>(() => adapter.ReadBytes(-1));
            Assert.Throws<ArgumentNullException>(() => adapter.WriteBuffer(null));
            // After Reset the adapter takes writes and SetLength.
            adapter.Reset();
            adapter.WriteByte(4);
            adapter.SetLength(3);
            Assert.Equal(3, adapter.GetLength());
            Assert.Equal(0, adapter.Seek(0, SeekOrigin.Begin));
            Assert.Equal(4, adapter.ReadByte());
            // Close disposes the adapter, so later calls throw ObjectDisposedException.
            adapter.Close();
            Assert.Throws<ObjectDisposedException>(() => adapter.GetLength());
        }
    }
}
