/*
 * Checks the numeric helpers: file size text, unit-to-pixel factors, range tests, approximate
 * equality, word packing, character set mapping, memory filling and the two rational types. The
 * one culture-dependent test switches to the invariant culture and restores the thread's culture
 * afterwards.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Threading;
using Framework.Extension;
using Framework.SystemEx;
using Xunit;

namespace Framework.Tests
{
    public class NumberTests
    {
        [Fact]
        public void FileSizeTextPicksTheUnit()
        {
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                Assert.Equal("999 B", 999L.ToFileSizeFormat());
                // 1536 / 1024 = 1.5 KB, while 2 << 20 is exactly 2 MB and 1 << 60 exactly 1 EB,
                // printing without decimals; a negative size stays in bytes.
                Assert.Equal("1.5 KB", 1536L.ToFileSizeFormat());
                Assert.Equal("2 MB", (2L << 20).ToFileSizeFormat());
                Assert.Equal("1 EB", (1L << 60).ToFileSizeFormat());
                Assert.Equal("-5 B", (-5L).ToFileSizeFormat());
                // 512 bytes forced into KB is 0.5 with no unit, and the unit value 42 yields just
                // the number.
                Assert.Equal("0.5", 512L.ToFileSizeFormatWithoutUnit(MathExt.FormatFileSizeUnit.KB));
                Assert.Equal("7", 7L.ToFileSizeFormat((MathExt.FormatFileSizeUnit)42));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void UnitToPixelFactorsScaleEveryPhysicalUnit()
        {
            // The expected factors assume 96 pixels per inch: a point is 1/72 inch, a document
            // unit 1/300 inch and an inch 25.4 millimetres; World gives PointF.Empty.
            Assert.Equal(new PointF(96f, 96f), GraphicsUnit.Inch.UnitToPixelFactors());
            Assert.Equal(new PointF(96f / 72f, 96f / 72f), GraphicsUnit.Point.UnitToPixelFactors());
            Assert.Equal(new PointF(96f / 300f, 96f / 300f), GraphicsUnit.Document.UnitToPixelFactors());
            Assert.Equal(new PointF(96f / 25.4f, 96f / 25.4f), GraphicsUnit.Millimeter.UnitToPixelFactors());
            Assert.Equal(new PointF(1, 1), GraphicsUnit.Pixel.UnitToPixelFactors());
            Assert.Equal(PointF.Empty, GraphicsUnit.World.UnitToPixelFactors());
        }

        [Fact]
        public void ClampAndRangeTestsAcceptEitherBoundOrder()
        {
            // Bounds work in either order, so 15 clamped to (10, 0) is 10 and -3 is 0.
            Assert.Equal(10, 15.Clamp(0, 10));
            Assert.Equal(10, 15.Clamp(10, 0));
            Assert.Equal(0, (-3).Clamp(10, 0));
            Assert.Equal(5, 5.EnsureRange(10, 0));
            Assert.True(10.IsClamp(10, 5));
            // The L variant excludes the first bound passed, whichever is smaller: 5 fails against
            // (5, 10) but passes against (10, 5); the R variant excludes the second bound.
            Assert.False(5.IsClampNeq(5, 10));
            Assert.False(5.IsClampNeqL(5, 10));
            Assert.True(10.IsClampNeqL(5, 10));
            Assert.True(5.IsClampNeqL(10, 5));
            Assert.True(5.IsClampNeqR(5, 10));
            Assert.False(10.IsClampNeqR(5, 10));
            Assert.True(5.BetweenOrEqual(5, 10));
            Assert.False(5.Between(5, 10));
            Assert.True(6.Between(10, 5));
        }

        [Fact]
        public void ApproxEqualsToleratesRoundingOnly()
        {
            // 0.1 + 0.2 differs from 0.3 only by rounding and passes, while a 0.00001 gap does
            // not; NaN matches only NaN.
            Assert.True((0.1 + 0.2).ApproxEquals(0.3));
            Assert.False(0.3.ApproxEquals(0.30001));
            Assert.True(1.0f.ApproxEquals(1.000001f));
            Assert.False(float.PositiveInfinity.ApproxEquals(float.MaxValue));
            Assert.True(double.NaN.ApproxEquals(double.NaN));
            Assert.False(double.NaN.ApproxEquals(0));
        }

        [Fact]
        public void WordsAndDigits()
        {
            // MakeInt keeps the low 16 bits of its first argument and puts the second above them,
            // 0xFFFF + 0x10000 = 131071; MakeShort and MakeWParam also take the low part first.
            Assert.Equal(131071, MathExt.MakeInt(-1, 1));
            Assert.Equal(0x0102, MathExt.MakeShort(2, 1));
            Assert.Equal((IntPtr)0x00020001, MathExt.MakeWParam(1, 2));
            Assert.Equal(65535, (-1).HiWord());
            Assert.Equal(-1, 0x7fffffff.SignedLoWord());
            Assert.Equal(-1, ((IntPtr)(-65536)).SignedHiWord());
            Assert.Equal(2, ((IntPtr)0x00020001).HiWord());
            Assert.Equal(1, ((IntPtr)0x00020001).LoWord());
            // A packed value of 0x80000000 or more, as a 64-bit process holds it.
            var packed = (IntPtr)0xFFFE8001L;
            Assert.Equal(new[] { 0xFFFE, -2, 0x8001, -32767 }, new[] { packed.HiWord(), packed.SignedHiWord(), packed.LoWord(), packed.SignedLoWord() });
            // Only the low 32 bits count: 0x180000000 leaves 0x80000000, which as int is
            // int.MinValue.
            Assert.Equal(int.MinValue, 0x180000000L.LoDWord());
            Assert.Equal(-1, ((IntPtr)0xFFFFFFFFL).LoDWord());
            Assert.Equal(1, MathExt.IntLength(0));
            Assert.Equal(19, MathExt.IntLength(long.MaxValue));
            Assert.Equal('b', MathExt.IntToHex(11));
            // Min and Max skip a null argument and give null when both are null.
            Assert.Equal(3, MathExt.Min(null, 3));
            Assert.Equal(-3, MathExt.Max(null, -3));
            Assert.Equal(2.0, MathExt.Min(2.0, 3.0));
            Assert.Null(MathExt.Max((double?)null, null));
        }

        [Fact]
        public void CharSetsAndCodePagesMapBothWays()
        {
            // Character set 134 and code page 936 map to each other; character set 255 gives -1
            // and code page 65001 maps to 1.
            Assert.Equal(936, ((byte)134).ToCodePage());
            Assert.Equal(134, 936.ToCharSet());
            Assert.Equal(-1, ((byte)255).ToCodePage());
            Assert.Equal(1, 65001.ToCharSet());
        }

        [Fact]
        public void MemSetFillsTheGivenLength()
        {
            var array = new byte[4];
            // Only the given count of 3 bytes is filled, leaving the last element 0.
            array.MemSet(7, 3);
            var memory = Marshal.AllocHGlobal(4);
            try
            {
                memory.MemSet(9, 4);
                new UIntPtr((ulong)memory.ToInt64()).MemSet(1, 1);

                Assert.Equal(new byte[] { 7, 7, 7, 0 }, array);
                // Read as a little-endian int the block is 0x09090901: the UIntPtr overload
                // overwrote only the lowest byte with 1.
                Assert.Equal(0x09090901, Marshal.ReadInt32(memory));
            }
            finally
            {
                Marshal.FreeHGlobal(memory);
            }
        }

        [Fact]
        public void RationalsPrintAndConvert()
        {
            var rate = new Fraction(30000, 1001);

            // 30000 / 1001 is about 29.97; a zero denominator gives NaN, and SignedRational prints
            // the sign where it was given.
            Assert.Equal("30000/1001", rate.ToString());
            Assert.Equal("30000:1001", rate.Format("{0}:{1}"));
            Assert.Equal(29.97, (double)rate, 2);
            Assert.True(double.IsNaN(new Fraction(0, 0).ComputeValue()));
            Assert.Equal("1/-2", new SignedRational(1, -2).ToString());
            Assert.Equal("1:-2", new SignedRational(1, -2).ToString(":"));
            Assert.Equal(-0.5, (double)new SignedRational(1, -2));
            Assert.True(double.IsNaN(new SignedRational(3, 0).ToDouble()));
        }
    }
}
