/*
 * Extension methods that copy a stream's bytes into a MemoryStream or a byte array, or guess the
 * text encoding of its bytes with a charset detector. The methods share no state. The one-argument
 * ToBytes passes the stream's whole Length as the count, and the one-argument GuessTextEncoding
 * falls back to Encoding.Default.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using Framework.NUniversalCharDet;

namespace Framework.Extension
{
    public static class StreamExt
    {
        /// <summary>
        /// 将流转换为MemoryStream
        /// </summary>
        /// <param name="stream">原始流</param>
        /// <returns>MemoryStream</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MemoryStream ToMemoryStream(this Stream stream)
        {
            // An unreadable stream yields null instead of an exception, so callers must check the
            // result.
            if (!stream.CanRead)
            {
                return null;
            }

            long oldPos = 0;
            if (stream.CanSeek)
            {
                oldPos = stream.Position;
                // The caller's position is saved here and restored after the copy, so a seekable
                // stream looks untouched afterwards.
                stream.Seek(0, System.IO.SeekOrigin.Begin);
            }

            const int BufferSize = 16384; //1024 * 16

            byte[] buffer = new byte[BufferSize];

            MemoryStream ms = new MemoryStream();

            int count;
            // A seekable stream is copied from its start; a non-seekable one from where it is.
            do
            {
                count = stream.Read(buffer, 0, buffer.Length);
                if (count > 0)
                {
                    ms.Write(buffer, 0, count);
                }
            } while (count > 0);

            if (stream.CanSeek)
            {
                stream.Seek(oldPos, System.IO.SeekOrigin.Begin);
            }

            // Rewinding lets the caller read the copy at once; without it the copy would sit at
            // its end and read nothing.
            ms.Seek(0, System.IO.SeekOrigin.Begin);

            return ms;
        }

        /// <summary>
        /// 将流转换为Bytes
        /// </summary>
        /// <param name="stream">原始流</param>
        /// <returns>Bytes</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static byte[] ToBytes(this Stream stream)
        {
            // The count is the full Length, but reading starts at the current position, so a
            // partly read stream returns fewer bytes. A Length above int.MaxValue throws
            // OverflowException here.
            return ToBytes(stream, checked((int)stream.Length));
        }

        /// <summary>
        /// 将流转换为Bytes
        /// </summary>
        /// <param name="stream">原始流</param>
        /// <param name="count">读取数据个数</param>
        /// <returns>Bytes</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static byte[] ToBytes(this Stream stream, int count)
        {
            byte[] result;

            // This BinaryReader is built without leaveOpen, so disposing it in the finally block
            // also closes the caller's stream.
            BinaryReader br = new BinaryReader(stream);
            try
            {
                // ReadBytes returns a shorter array when the stream ends before count bytes.
                result = br.ReadBytes(count);
            }
            finally
            {
                if (br != null)
                {
                    ((IDisposable)br).Dispose();
                }
            }

            return result;
        }

        /// <summary>
        /// [目前不支持超过32bit的长度的流]将流转换为Bytes
        /// </summary>
        /// <param name="stream">原始流</param>
        /// <param name="count">读取数据个数</param>
        /// <returns>Bytes数据序列</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static byte[] ToBytesOneByOne(this Stream stream, int count)
        {
            byte[] buffer = new byte[count];

            int totalOffsetLength = 0;

            int ret = -1;

            // Each Read asks for one byte and the loop stops on end of stream or when count
            // reaches zero. For example, count 5 on a 3-byte stream reads 3 bytes, then Read
            // returns 0.
            while (ret != 0 && count > 0)
            {
                ret = stream.Read(buffer, totalOffsetLength, 1);

                count = checked(count - ret);
                totalOffsetLength = checked(totalOffsetLength + ret);
            }

            // Continuing that example, the 5-byte buffer is cut to 3 bytes; a count of 0 returns
            // an empty array.
            if (totalOffsetLength != buffer.Length)
            {
                //返回数据长度小于请求长度，将缓冲区大小
                Array.Resize(ref buffer, totalOffsetLength);
            }

            return buffer;
        }

        /// <summary>
        /// [目前不支持超过32bit的长度的流]Guess流中文本编码
        /// </summary>
        /// <param name="stream">流</param>
        /// <returns>编码</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Encoding GuessTextEncoding(this Stream stream)
        {
            return GuessTextEncoding(stream, Encoding.Default);
        }

        /// <summary>
        /// [目前不支持超过32bit的长度的流]Guess流中文本编码
        /// </summary>
        /// <param name="stream">流</param>
        /// <param name="defaultEncoding">默认编码，如果猜测失败则返回此参数</param>
        /// <returns>编码</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Encoding GuessTextEncoding(this Stream stream, Encoding defaultEncoding)
        {
            Encoding encoding;

            try
            {
                byte[] data = new byte[8192];

                UniversalDetector det = new UniversalDetector(null);

                int totalRead = 0;

                // At most 262144 bytes are fed, in 8192-byte chunks, which is 32 reads. The loop
                // stops earlier once the detector reports it is done. The stream is left at the
                // position after the last read.
                while (totalRead < 262144 && !det.IsDone())
                {
                    int len = stream.Read(data, 0, data.Length);

                    if (len <= 0)
                    {
                        break;
                    }

                    totalRead = checked(totalRead + len);
                    det.HandleData(data, 0, len);
                }

                det.DataEnd();

                string enc = det.GetDetectedCharset();
                det.Reset();
                // Any failure, including an unknown or null charset name reaching GetEncoding,
                // falls to the catch and returns defaultEncoding.
                encoding = Encoding.GetEncoding(enc);
            }
            catch
            {
                encoding = defaultEncoding;
            }

            return encoding;
        }
    }
}
