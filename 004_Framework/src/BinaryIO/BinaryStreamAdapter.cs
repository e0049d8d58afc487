/*
 * Wraps a MemoryStream in a reader and writer that stores booleans, bytes, chars and integers in
 * big-endian order, so multi-byte values go out most significant byte first. Public methods reach
 * the stream through small static helpers that cast the object-typed BaseStream field back to
 * Stream. Each fixed-width write fills the shared scratch buffer and then hands a slice of it to
 * the stream. Methods ending in At save the position, seek to an absolute offset, do one plain
 * read or write and seek back. Closing disposes the stream, and Reset installs a fresh one
 * afterwards.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace BinaryIO
{
    [Serializable]
    [ComVisible(true)]
    internal partial class BinaryStreamAdapter : IDisposable
    {
        /// <summary>
        /// Scratch array of 16 bytes. Each fixed-width write overwrites its first bytes and writes
        /// them out before returning, so nothing in it carries over between calls.
        /// </summary>
        private readonly object buffer;
        /// <summary>
        /// Encoder built from the encoding field by every constructor.
        /// </summary>
        private object encoder;
        /// <summary>
        /// Text encoding chosen at construction. It is Encoding.Default unless a constructor
        /// receives one, and the read and write methods here never consult it.
        /// </summary>
        private readonly object encoding;

        /// <summary>
        /// Shared instance created once by the static constructor over its own expandable stream,
        /// so every user of Default moves the same position.
        /// </summary>
        public static readonly object Default;
        /// <summary>
        /// Current stream, typed as object and cast to Stream in each helper. Reset replaces it, so
        /// a reference taken before a Reset points at the closed stream.
        /// </summary>
        protected object BaseStream;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BinaryStreamAdapter()
        {
            // An empty expandable MemoryStream, so writes grow it as needed.
            BaseStream = new MemoryStream();
            buffer = new byte[16];
            encoding = GetDefaultEncoding();
            encoder = CreateEncoder(encoding);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BinaryStreamAdapter(Encoding textEncoding)
        {
            BaseStream = new MemoryStream();
            buffer = new byte[16];
            encoding = textEncoding;
            encoder = CreateEncoder(encoding);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BinaryStreamAdapter(byte[] data)
                : this(data, 0, data.Length)
        {
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BinaryStreamAdapter(byte[] data, int index, int count)
        {
            // With writable set to false, every write or SetLength on this instance throws
            // NotSupportedException until Reset. The stream sees only data from index for count
            // bytes: index 4 and count 8 expose bytes 4 to 11.
            MemoryStream stream = new MemoryStream(data, index, count, false);
            // Position 0 is relative to index, so the first read returns data[index].
            SetStreamPosition(stream, 0L);
            BaseStream = stream;
            buffer = new byte[16];
            encoding = GetDefaultEncoding();
            encoder = CreateEncoder(encoding);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BinaryStreamAdapter(byte[] data, Encoding textEncoding)
        {
            // This stream is writable but sized to the array. Overwriting in place works, while
            // writing past data.Length throws NotSupportedException.
            MemoryStream stream = new MemoryStream(data);
            SetStreamPosition(stream, 0L);
            BaseStream = stream;
            buffer = new byte[16];
            encoding = textEncoding;
            encoder = CreateEncoder(encoding);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Reset()
        {
            // Close disposes the current stream, so a new empty expandable stream takes its
            // place. An instance built over a byte array becomes writable and growable after this
            // call.
            CloseInstance(this);
            BaseStream = new MemoryStream();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual void Close()
        {
            // Close and IDisposable.Dispose both go through Dispose(true), which closes the
            // stream; later stream calls throw ObjectDisposedException.
            DisposeInstance(this, true);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected virtual void Dispose(bool disposing)
        {
            // The disposing flag is not checked, so every path that reaches here closes the
            // stream.
            CloseStream(BaseStream);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual void Flush()
        {
            FlushStream(BaseStream);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual long Seek(int offset, SeekOrigin origin)
        {
            // The int offset widens to long for Stream.Seek. With SeekOrigin.Begin it is absolute,
            // and a target before the start throws IOException.
            return SeekStream(BaseStream, offset, origin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual void SetLength(long length)
        {
            // On an instance built over a caller's array this throws NotSupportedException when
            // the stream isn't writable or the length exceeds the array.
            SetStreamLength(BaseStream, length);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool HasMoreData()
        {
            // True while at least one byte lies between the position and the end. A position
            // seeked past the end gives false.
            return GetStreamPosition(BaseStream) < GetStreamLength(BaseStream);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        void IDisposable.Dispose()
        {
            DisposeInstance(this, true);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteBoolean(bool value)
        {
            ((byte[])buffer)[0] = checked((byte)(value ? 1 : 0));
            // True writes 1 and false writes 0, and ReadBoolean treats any nonzero byte as true.
            WriteStream(BaseStream, buffer, 0, 1);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteByte(byte value)
        {
            WriteStreamByte(BaseStream, value);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteByteAt(int offset, byte value)
        {
            // The checked cast throws OverflowException before any seek if the position exceeds
            // int.MaxValue. If the write throws, the restoring seek does not run and the position
            // stays near offset.
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            // Writing at or past the end of an expandable stream extends it, and a gap left by
            // seeking past the end reads back as zeros.
            WriteByte(value);
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteBuffer(byte[] data)
        {
            if (data == null)
            {
                // The parameter name comes from the string table by numeric id.
                throw new ArgumentNullException((string)GetMessage(1450));
            }

            WriteStream(BaseStream, data, 0, data.Length);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteRange(byte[] data, int index, int count)
        {
            // Without a null check here, Stream.Write's own argument checks decide what data,
            // index and count may be.
            WriteStream(BaseStream, data, index, count);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteChar(char value)
        {
            // Writes the UTF-16 code unit as two big-endian bytes and ignores the encoding field:
            // 'A' (0x0041) becomes 00 41.
            WriteUInt16(value);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteCharAt(int offset, char value)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            WriteChar(value);
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteUInt16(ushort value)
        {
            ((byte[])buffer)[0] = unchecked((byte)(value >> 8));
            ((byte[])buffer)[1] = unchecked((byte)value);
            // High byte goes first: 0x1234 writes 12 then 34.
            WriteStream(BaseStream, buffer, 0, 2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteUInt16At(int offset, ushort value)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            WriteUInt16(value);
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteInt32(int value)
        {
            // Reinterprets the bits, so -1 writes FF FF FF FF.
            WriteUInt32(unchecked((uint)value));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteUInt32(uint value)
        {
            ((byte[])buffer)[0] = unchecked((byte)(value >> 24));
            ((byte[])buffer)[1] = unchecked((byte)(value >> 16));
            ((byte[])buffer)[2] = unchecked((byte)(value >> 8));
            ((byte[])buffer)[3] = unchecked((byte)value);
            // 0x01020304 writes 01 02 03 04.
            WriteStream(BaseStream, buffer, 0, 4);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteUInt32At(int offset, uint value)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            WriteUInt32(value);
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteInt64(long value)
        {
            ((byte[])buffer)[0] = unchecked((byte)(value >> 56));
            ((byte[])buffer)[1] = unchecked((byte)(value >> 48));
            ((byte[])buffer)[2] = unchecked((byte)(value >> 40));
            ((byte[])buffer)[3] = unchecked((byte)(value >> 32));
            ((byte[])buffer)[4] = unchecked((byte)(value >> 24));
            ((byte[])buffer)[5] = unchecked((byte)(value >> 16));
            ((byte[])buffer)[6] = unchecked((byte)(value >> 8));
            ((byte[])buffer)[7] = unchecked((byte)value);
            // Only the low byte of each shift is kept, so sign bits from the arithmetic shift drop
            // out except where they belong: -2 writes seven FF bytes then FE.
            WriteStream(BaseStream, buffer, 0, 8);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void WriteInt64At(int offset, long value)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            WriteInt64(value);
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool ReadBoolean()
        {
            return ReadByte() != 0;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public byte ReadByte()
        {
            // At end of stream Stream.ReadByte returns -1, and the checked cast turns that into
            // OverflowException. Every read built on ReadByte therefore throws when data runs out
            // instead of returning a partial value.
            return checked((byte)ReadStreamByte(BaseStream));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public byte ReadByteAt(int offset)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            byte value = ReadByte();
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
            return value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public byte[] ReadBytes(int count)
        {
            // The explicit check makes a negative count throw ArgumentOutOfRangeException. A count
            // of 0 returns an empty array, and near the end the array holds only the bytes left.
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException((string)GetMessage(2270));
            }

            byte[] result = new byte[count];
            Array.Resize(ref result, ReadStream(BaseStream, result, 0, count));
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public char ReadChar()
        {
            return (char)ReadUInt16();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public char ReadCharAt(int offset)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            char value = ReadChar();
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
            return value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public ushort ReadUInt16()
        {
            // C# evaluates the left ReadByte first, so the first byte becomes the high half. The
            // combined value is at most 0xFFFF, so the checked cast cannot overflow.
            return checked((ushort)(ReadByte() << 8 | ReadByte()));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public ushort ReadUInt16At(int offset)
        {
            int savedPosition = checked((int)GetStreamPosition(BaseStream));
            SeekInstance(this, offset, SeekOrigin.Begin);
            ushort value = ReadUInt16();
            SeekInstance(this, savedPosition, SeekOrigin.Begin);
            return value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public int ReadInt32()
        {
            // Operands run left to right, so bytes 80 00 00 01 give 0x80000001, a negative int,
            // because the first byte shifted by 24 lands in the sign bit.
            return ReadByte() << 24 | ReadByte() << 16 | ReadByte() << 8 | ReadByte();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public uint ReadUInt32()
        {
            return unchecked((uint)ReadInt32());
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public long ReadInt64()
        {
            // Both halves are reinterpreted as uint, so the low half is zero-extended when ORed
            // into the long. Bytes 00 00 00 01 FF FF FF FF give 0x1FFFFFFFF, not -1.
            uint high = unchecked((uint)ReadInt32());
            uint low = unchecked((uint)ReadInt32());
            return ((long)high << 32) | low;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [SpecialName]
        public int GetLength()
        {
            // Checked narrowing throws OverflowException for streams longer than int.MaxValue
            // bytes.
            return checked((int)GetStreamLength(BaseStream));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [SpecialName]
        public int GetPosition()
        {
            return checked((int)GetStreamPosition(BaseStream));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [SpecialName]
        public void SetPosition(int value)
        {
            // A position beyond the length is allowed, and the next write on an expandable stream
            // fills the gap with zeros. A negative value throws ArgumentOutOfRangeException.
            SetStreamPosition(BaseStream, value);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public int GetRemainingCount()
        {
            // Negative when the position was set past the end, so HasRemaining is false there.
            return checked((int)(GetStreamLength(BaseStream) - GetStreamPosition(BaseStream)));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool HasRemaining()
        {
            return GetRemainingCount() > 0;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Rewind()
        {
            // Returns to the first visible byte, which for an instance built over part of an array
            // is data[index].
            SeekInstance(this, 0, SeekOrigin.Begin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static BinaryStreamAdapter()
        {
            // Runs once before first use of the type and uses the parameterless constructor, so
            // Default starts empty with Encoding.Default.
            Default = new BinaryStreamAdapter();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static object GetDefaultEncoding()
        {
            // Encoding.Default depends on the runtime: the system ANSI code page on .NET Framework
            // and UTF-8 on .NET Core and later.
            return Encoding.Default;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static object CreateEncoder(object textEncoding)
        {
            return ((Encoding)textEncoding).GetEncoder();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static bool IsAlwaysFalse()
        {
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void SetStreamPosition(object stream, long position)
        {
            ((Stream)stream).Position = position;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void CloseInstance(object instance)
        {
            ((BinaryStreamAdapter)instance).Close();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void DisposeInstance(object instance, bool disposing)
        {
            ((BinaryStreamAdapter)instance).Dispose(disposing);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void CloseStream(object stream)
        {
            ((Stream)stream).Close();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void FlushStream(object stream)
        {
            ((Stream)stream).Flush();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static long SeekStream(object stream, long offset, SeekOrigin origin)
        {
            return ((Stream)stream).Seek(offset, origin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void SetStreamLength(object stream, long length)
        {
            ((Stream)stream).SetLength(length);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static long GetStreamPosition(object stream)
        {
            return ((Stream)stream).Position;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static long GetStreamLength(object stream)
        {
            return ((Stream)stream).Length;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ReadStream(object stream, object target, int index, int count)
        {
            return ((Stream)stream).Read((byte[])target, index, count);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void WriteStream(object stream, object source, int index, int count)
        {
            ((Stream)stream).Write((byte[])source, index, count);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void WriteStreamByte(object stream, byte value)
        {
            ((Stream)stream).WriteByte(value);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static long SeekInstance(object instance, int offset, SeekOrigin origin)
        {
            // Goes through the virtual Seek, so a subclass override also changes where the At
            // methods land.
            return ((BinaryStreamAdapter)instance).Seek(offset, origin);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static object GetMessage(int id)
        {
            // Looks up a localized string by numeric id. The throwing methods pass the result as
            // the exception's parameter name.
            return Localization.StringLookup.GetString(id);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ReadStreamByte(object stream)
        {
            // Returns the byte as 0 to 255, or -1 at end of stream.
            return ((Stream)stream).ReadByte();
        }
    }
}
