namespace Framework.Extension
{
    #region Using

    using System;
    using System.Drawing;
    using System.Runtime.CompilerServices;

    #endregion

    /// <summary>
    /// Static class with some Math-related and some handy extension methods.
    /// </summary>
    public static class MathExt
    {
        /// <summary>
        /// Specifies some units used for file sizes.
        /// </summary>
        public enum FormatFileSizeUnit
        {
            /// <summary>
            /// Byte size unit.
            /// </summary>
            B = 0,

            /// <summary>
            /// Byte size unit.
            /// </summary>
            Bytes = 0,

            /// <summary>
            /// KiloByte size unit.
            /// </summary>
            KB = 1,

            /// <summary>
            /// MegaByte size unit.
            /// </summary>
            MB = 2,

            /// <summary>
            /// GigaByte size unit.
            /// </summary>
            GB = 3,

            /// <summary>
            /// TeraByte size unit.
            /// </summary>
            TB = 4,

            /// <summary>
            /// PetaByte size unit.
            /// </summary>
            PB = 5,

            /// <summary>
            /// ExaByte size unit.
            /// </summary>
            EB = 6,

            /// <summary>
            /// ZettaByte size unit.
            /// </summary>
            ZB = 7,

            /// <summary>
            /// YottaByte size unit.
            /// </summary>
            YB = 8
        }

        /// <summary>
        /// Returns the number of pixels per unit,
        /// from the given <see cref="GraphicsUnit"/>.
        /// </summary>
        /// <param name="graphicsUnit">The <see cref="GraphicsUnit"/> from which the data is returned.</param>
        /// <returns>A <see cref="PointF"/>, that
        /// holds the information about the ratio of pixels per unit
        /// for X and Y.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static PointF UnitToPixelFactors(this GraphicsUnit graphicsUnit)
        {
            switch (graphicsUnit)
            {
                case GraphicsUnit.Display:
                    return new PointF(1, 1);
                case GraphicsUnit.Document:
                    return new PointF(96f / 300f, 96f / 300f);
                case GraphicsUnit.Inch:
                    return new PointF(96f, 96f);
                case GraphicsUnit.Millimeter:
                    return new PointF(96f / 25.4f, 96f / 25.4f);
                case GraphicsUnit.Pixel:
                    return new PointF(1, 1);
                case GraphicsUnit.Point:
                    return new PointF(96f / 72f, 96f / 72f);
                case GraphicsUnit.World:
                    return new PointF(0, 0);
                default:
                    return new PointF(0, 0);
            }
        }

        /// <summary>
        /// Converts an integer value (<paramref name="charSet"/>) to a code page.
        /// </summary>
        /// <param name="charSet">A char set to convert to a code page.</param>
        /// <returns>The converted code page or -1 if the value could not be converted.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int ToCodePage(this byte charSet)
        {
            // Keys are Windows font character-set identifiers. The OEM set and any unknown value
            // return -1, meaning no code page applies.
            switch (charSet)
            {
                case 186: return 1257;     // baltic
                case 204: return 1251;     // cyrillic
                case 238: return 1250;     // central europe
                case 222: return 874;      // thai
                case 136: return 950;      // chinese, traditional
                case 134: return 936;      // chinese, simplified
                case 0: return 1252;       // ansi
                case 162: return 1254;     // turkish
                case 177: return 1255;     // hebrew
                case 178: return 1256;     // arabic
                case 161: return 1253;     // greek
                case 128: return 932;      // japanese
                case 129: return 949;      // korean
                case 255: return -1;       // OEM/DOS
                default: return -1;        // default - OEM/DOS
            }
        }

        /// <summary>
        /// Converts a code page to a char set.
        /// </summary>
        /// <param name="codePage">A code page to convert to a char set.</param>
        /// <returns>A char set that corresponds to the given code page.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static byte ToCharSet(this int codePage)
        {
            // Inverse of ToCodePage for the same thirteen pairs. For these values, a round trip
            // through both methods returns the input.
            switch (codePage)
            {
                case 1252: return 0;      // ANSI - Latin I
                case 1257: return 186;    // Baltic
                case 1251: return 204;    // Cyrillic
                case 1250: return 238;    // Central Europe
                case 874: return 222;     // Thai
                case 950: return 136;     // Chinese (Traditional)
                case 936: return 134;     // Chinese (Simplified)
                case 932: return 128;     // Japanese
                case 949: return 129;     // Korean
                case 1254: return 162;    // Turkish
                case 1255: return 177;    // Hebrew
                case 1256: return 178;    // Arabic
                case 1253: return 161;    // Greek
                default: return 1;        // default
            }
        }

        /// <summary>
        /// Creates an integer from two short values.
        /// </summary>
        /// <param name="low">The low 16 bits of the value.</param>
        /// <param name="high">The high 16 bits of the value.</param>
        /// <returns>An integer that is build from the representation of the two input values.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int MakeShort(int low, int high)
        {
            return checked((short)high << 8 | (short)low & 0xFF);
        }

        /// <summary>
        /// Creates an integer from two integer values.
        /// </summary>
        /// <param name="low">The low 16 bits of the value.</param>
        /// <param name="high">The high 16 bits of the value.</param>
        /// <returns>An integer that is build from the representation of the two input values.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int MakeInt(int low, int high)
        {
            // low is masked so a negative low cannot fill the high half with sign bits. Bits of
            // high above the 16th are shifted out. Example: MakeInt(-1, 1) is 0x0001FFFF = 131071,
            // and a high of 0x8000 or more gives a negative result.
            return (high << 16) | (low & 0xFFFF);
        }

        /// <summary>
        /// Returns a value from two given word values.
        /// </summary>
        /// <param name="low">The low-order word of the new value.</param>
        /// <param name="high">The high-order word of the new value.</param>
        /// <returns>An <see cref="IntPtr"/>.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IntPtr MakeWParam(int low, int high)
        {
            // Packs exactly like MakeLParam.
            return MakeLParam(low, high);
        }

        /// <summary>
        /// Returns a value from two given word values.
        /// </summary>
        /// <param name="low">The low-order word of the new value.</param>
        /// <param name="high">The high-order word of the new value.</param>
        /// <returns>An <see cref="IntPtr"/>.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IntPtr MakeLParam(int low, int high)
        {
            // Same packing as MakeInt. The int converts to IntPtr by sign extension. In a 64-bit
            // process, a high word of 0x8000 or more therefore gives a negative pointer value, not
            // one above 2^31.
            return (IntPtr)((high << 16) | (low & 0xffff));
        }

        /// <summary>
        /// Returns the hi word of a given DWORD.
        /// </summary>
        /// <param name="n">The value which the hi word should be returned from.</param>
        /// <returns>The hi word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int HiWord(this IntPtr n)
        {
            unchecked
            {
                // The unchecked cast keeps the low 32 bits, so in a 64-bit process a value of
                // 0x80000000 or more gives its words as in a 32-bit one.
                return HiWord((int)(long)n);
            }
        }

        /// <summary>
        /// Returns the lo word of a given DWORD.
        /// </summary>
        /// <param name="n">The value which the lo word should be returned from.</param>
        /// <returns>The lo word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LoWord(this IntPtr n)
        {
            unchecked
            {
                // Same low 32 bits as HiWord.
                return LoWord((int)(long)n);
            }
        }

        /// <summary>
        /// Returns the hi word of a given DWORD.
        /// </summary>
        /// <param name="n">The value which the hi word should be returned from.</param>
        /// <returns>The hi word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int HiWord(this int n)
        {
            // >> on an int is arithmetic and copies the sign bit down, so the mask is needed. For
            // -1 the shift gives -1, and the mask turns it into 65535. The result is always 0 to
            // 65535.
            return (n >> 16) & 0xffff;
        }

        /// <summary>
        /// Returns the lo word of a given DWORD.
        /// </summary>
        /// <param name="n">The value which the lo word should be returned from.</param>
        /// <returns>The lo word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LoWord(this int n)
        {
            // Always 0 to 65535; the sign of n is dropped.
            return n & 0xffff;
        }

        /// <summary>
        /// Returns the hi word of a given DWORD in a signed representation.
        /// </summary>
        /// <param name="n">The value which the hi word should be returned from.</param>
        /// <returns>The signed hi word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int SignedHiWord(this IntPtr n)
        {
            unchecked
            {
                // Same low 32 bits as HiWord.
                return SignedHiWord((int)(long)n);
            }
        }


        /// <summary>
        /// Returns the lo word of a given DWORD in a signed representation.
        /// </summary>
        /// <param name="n">The value which the lo word should be returned from.</param>
        /// <returns>The signed lo word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int SignedLoWord(this IntPtr n)
        {
            unchecked
            {
                // Same low 32 bits as HiWord.
                return SignedLoWord((int)(long)n);
            }
        }

        /// <summary>
        /// Returns the hi word of a given DWORD in a signed representation.
        /// </summary>
        /// <param name="n">The value which the hi word should be returned from.</param>
        /// <returns>The signed hi word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int SignedHiWord(this int n)
        {
            unchecked
            {
                // unchecked lets the cast reinterpret 0x8000 to 0xFFFF as negative values instead
                // of throwing in a checked build. A high word of 0xFFFF becomes -1.
                return (short)n.HiWord();
            }
        }

        /// <summary>
        /// Returns the lo word of a given DWORD in a signed representation.
        /// </summary>
        /// <param name="n">The value which the lo word should be returned from.</param>
        /// <returns>The signed lo word part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int SignedLoWord(this int n)
        {
            unchecked
            {
                // Same reinterpretation for the low word, so 0x0000FFFF gives -1.
                return (short)n.LoWord();
            }
        }

        /// <summary>
        /// Returns the lo dword of a given qword.
        /// </summary>
        /// <param name="n">The value which the lo dword should be returned from.</param>
        /// <returns>The lo dword part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LoDWord(this IntPtr n)
        {
            unchecked
            {
                // Widening IntPtr to long never loses bits, so 32- and 64-bit values are split the
                // same way.
                return ((long)n).LoDWord();
            }
        }

        /// <summary>
        /// Returns the lo dword of a given qword.
        /// </summary>
        /// <param name="n">The value which the lo dword should be returned from.</param>
        /// <returns>The lo dword part of the given value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LoDWord(this long n)
        {
            unchecked
            {
                // The mask is 0xFFFFFFFF held as a long, which keeps only the low 32 bits.
                var result = n & Convert.ToInt64(uint.MaxValue);
                // The cast reinterprets bit 31 as the sign. 0x180000000 gives int.MinValue, and
                // 0xFFFFFFFF gives -1.
                return (int)result;
            }
        }

        /// <summary>
        /// Clamp a value between two other values. Doesn't take in account whether value1 is greater than 
        /// value2 or not. It's made so that if there would be a return value other than the other two values, 
        /// the first value would be returned.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: T. First value if the value to determine on was not between the two other values. 
        /// Value to determine on if value1 is greater than or equal to value2. If it's not, the value to determine on is returned.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T Clamp<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Either bound may be the larger one. The value comes back unchanged when it lies
            // inside the range or on a bound; otherwise the nearer bound is returned. 15.Clamp(0,
            // 10) and 15.Clamp(10, 0) both give 10, and -3.Clamp(10, 0) gives 0.
            return value1.CompareTo(value2) > 0 ? (value2.CompareTo(value) > 0 ? value2 : value.CompareTo(value1) <= 0 ? value : value1) : (value1.CompareTo(value) > 0 ? value1 : value.CompareTo(value2) <= 0 ? value : value2);
        }

        /// <summary>
        /// Check if value is greater than or equal to the lower bound, and smaller than or equal to the upper bound.
        /// Doesn't take in account whether value1 is greater than value2 or not.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value between the two other values or let's say side_condition: 
        /// value1 &lt;= Value &lt;= value2 or lower$bound &lt;= Value &lt;= upper$bound.</returns>
        /// <seealso cref="IsClampNeq"/>
        /// <seealso cref="IsClampNeqL"/>
        /// <seealso cref="IsClampNeqR"/>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsClamp<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Inclusive at both ends and independent of bound order, so 10.IsClamp(10, 5) is true.
            // With equal bounds, only that one value matches.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) >= 0 && value.CompareTo(value2) >= 0) : (value2.CompareTo(value) >= 0 && value.CompareTo(value1) >= 0);
        }

        /// <summary>
        /// Check if value is greater than the lower bound, and smaller than the upper bound (not equal to).
        /// Doesn't take in account whether value1 is greater than value2 or not.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value between the two other values or let's say side_condition: 
        /// value1 &lt; Value &lt; value2 or lower$bound &lt; Value &lt; upper$bound.</returns>
        /// <seealso cref="IsClamp"/>
        /// <seealso cref="IsClampNeqL"/>
        /// <seealso cref="IsClampNeqR"/>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsClampNeq<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Exclusive at both ends, so equal bounds never match anything.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) > 0 && value.CompareTo(value2) > 0) : (value2.CompareTo(value) > 0 && value.CompareTo(value1) > 0);
        }

        /// <summary>
        /// Check if value is greater than or equal to the lower bound, but smaller than the upper bound (not equal to).
        /// Doesn't take in account whether value1 is greater than value2 or not.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value between the two other values or let's say side_condition: 
        /// value1 &lt;= Value &lt; value2 or lower$bound &lt;= Value &lt; upper$bound.</returns>
        /// <seealso cref="IsClampNeq"/>
        /// <seealso cref="IsClamp"/>
        /// <seealso cref="IsClampNeqR"/>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsClampNeqL<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // The excluded end is always value1 and the included end is always value2, whichever
            // of them is larger. 5.IsClampNeqL(5, 10) is false and 10.IsClampNeqL(5, 10) is true.
            // With the bounds swapped to (10, 5), 10 gives false and 5 gives true.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) > 0 && value.CompareTo(value2) >= 0) : (value2.CompareTo(value) >= 0 && value.CompareTo(value1) > 0);
        }

        /// <summary>
        /// Check if value is greater than the lower bound, but smaller than or equal to the upper bound.
        /// Doesn't take in account whether value1 is greater than value2 or not.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value between the two other values or let's say side_condition: 
        /// value1 &lt; Value &lt;= value2 or lower$bound &lt; Value &lt;= upper$bound.</returns>
        /// <seealso cref="IsClampNeq"/>
        /// <seealso cref="IsClampNeqL"/>
        /// <seealso cref="IsClamp"/>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsClampNeqR<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // The reverse of IsClampNeqL: value1 is always included and value2 always excluded,
            // whichever is larger. 5.IsClampNeqR(5, 10) is true and 10.IsClampNeqR(5, 10) is
            // false.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) >= 0 && value.CompareTo(value2) > 0) : (value2.CompareTo(value) > 0 && value.CompareTo(value1) >= 0);
        }

        /// <summary>
        /// Ensures that a value is within a given range.
        /// If it's not, the first value that is within the range is returned.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: T. The value to determine on, if it's within the range; 
        /// otherwise the bound it exceeds.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T EnsureRange<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Same expression as Clamp, so both return identical results for every input.
            return value1.CompareTo(value2) > 0 ? (value2.CompareTo(value) > 0 ? value2 : value.CompareTo(value1) <= 0 ? value : value1) : (value1.CompareTo(value) > 0 ? value1 : value.CompareTo(value2) <= 0 ? value : value2);
        }

        /// <summary>
        /// Check if value is in range of the two other values. Equal to is acceptable.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value between the two other values or let's say side_condition: 
        /// value1 &lt;= Value &lt;= value2 or lower$bound &lt;= Value &lt;= upper$bound.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool BetweenOrEqual<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Same test as IsClamp.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) >= 0 && value.CompareTo(value2) >= 0) : (value2.CompareTo(value) >= 0 && value.CompareTo(value1) >= 0);
        }

        /// <summary>
        /// Check if value is in range of the two other values. Equal to is not acceptable.
        /// </summary>
        /// <typeparam name="T">Any type that implements <see cref="IComparable&lt;T&gt;"/>.</typeparam>
        /// <param name="value">Type: T. Value to determine on.</param>
        /// <param name="value1">Type: T. First value to compare to.</param>
        /// <param name="value2">Type: T. Second value to compare to.</param>
        /// <returns>Type: bool. Is the value in between the two other values or side_condition: value1 &lt; Value &lt; value2.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool Between<T>(this T value, T value1, T value2) where T : IComparable<T>
        {
            // Same test as IsClampNeq, so 5.Between(5, 10) is false.
            return value1.CompareTo(value2) > 0 ? (value1.CompareTo(value) > 0 && value.CompareTo(value2) > 0) : (value2.CompareTo(value) > 0 && value.CompareTo(value1) > 0);
        }

        /// <summary>
        /// Calculates the length of an integer value, in the context of a string conversion.
        /// </summary>
        /// <param name="value">The value which should be used.</param>
        /// <returns>The length of the integer when being presented as a string.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int IntLength(long value)
        {
            // Counts digits by comparing against powers of ten, so 0 to 9 give 1 and 10 gives 2.
            // The last step casts to ulong because 10^19 exceeds long.MaxValue and C# does not
            // compare long with ulong. The value is at least 10^18 at that point, so the checked
            // cast cannot throw.
            return value < 10 ? 1
                : value < 100 ? 2
                : value < 1000 ? 3
                : value < 10000 ? 4
                : value < 100000 ? 5
                : value < 1000000 ? 6
                : value < 10000000 ? 7
                : value < 100000000 ? 8
                : value < 1000000000 ? 9
                : value < 10000000000 ? 10
                : value < 100000000000 ? 11
                : value < 1000000000000 ? 12
                : value < 10000000000000 ? 13
                : value < 100000000000000 ? 14
                : value < 1000000000000000 ? 15
                : value < 10000000000000000 ? 16
                : value < 100000000000000000 ? 17
                : value < 1000000000000000000 ? 18
                : checked((ulong)value) < 10000000000000000000 ? 19
                : 20;
        }

        /// <summary>
        /// Converts a decimal to the hex representation of this decimal.
        /// </summary>
        /// <param name="value">The value which is to be converted.</param>
        /// <returns>The hex character.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static char IntToHex(int value)
        {
            // Maps 0 to 15 to '0'..'9' and then lower-case 'a'..'f', so 11 gives 'b'. Other inputs
            // do not give a hex digit.
            return value <= 9 ? checked((char)(value + '0')) : checked((char)(value - 10 + 'a'));
        }

        /// <summary>
        /// Returns the smaller of the two values given, with nullable int types as the inputs.
        /// If one input is null and the other not, the input unequal to null is returned as the result.
        /// If both input are null, null is returned.
        /// </summary>
        /// <param name="value1">The first value to compare the min with.</param>
        /// <param name="value2">The second value to compare the min with.</param>
        /// <returns>Type: <see cref="Int32"/>. The resulting min value of the two inputs.
        /// Null, if both are null.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int? Min(int? value1, int? value2)
        {
            // null means no value rather than a small number: Min(null, 3) is 3, not null.
            return value1 == null ? value2 : value2 == null ? value1 : Math.Min((int)value1, (int)value2);
        }

        /// <summary>
        /// Returns the higher of the two values given, with nullable int types as the inputs.
        /// If one input is null and the other not, the input unequal to null is returned as the result.
        /// If both input are null, null is returned.
        /// </summary>
        /// <param name="value1">The first value to compare the max with.</param>
        /// <param name="value2">The second value to compare the max with.</param>
        /// <returns>Type: <see cref="Int32"/>. The resulting max value of the two inputs.
        /// Null, if both are null.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int? Max(int? value1, int? value2)
        {
            // null is skipped, not treated as the largest value: Max(null, -3) is -3.
            return value1 == null ? value2 : value2 == null ? value1 : Math.Max((int)value1, (int)value2);
        }

        /// <summary>
        /// Returns the smaller of the two values given, with nullable double types as the inputs.
        /// If one input is null and the other not, the input unequal to null is returned as the result.
        /// If both input are null, null is returned.
        /// </summary>
        /// <param name="value1">The first value to compare the min with.</param>
        /// <param name="value2">The second value to compare the min with.</param>
        /// <returns>Type: <see cref="Double"/>. The resulting min value of the two inputs.
        /// Null, if both are null.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double? Min(double? value1, double? value2)
        {
            // Math.Min returns NaN if either argument is NaN, so a NaN wins over any number here.
            // Only null is skipped.
            return value1 == null ? value2 : value2 == null ? value1 : Math.Min((double)value1, (double)value2);
        }

        /// <summary>
        /// Returns the higher of the two values given, with nullable double types as the inputs.
        /// If one input is null and the other not, the input unequal to null is returned as the result.
        /// If both input are null, null is returned.
        /// </summary>
        /// <param name="value1">The first value to compare the max with.</param>
        /// <param name="value2">The second value to compare the max with.</param>
        /// <returns>Type: <see cref="Double"/>. The resulting max value of the two inputs.
        /// Null, if both are null.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double? Max(double? value1, double? value2)
        {
            // Math.Max also returns NaN when either argument is NaN. Only null is skipped.
            return value1 == null ? value2 : value2 == null ? value1 : Math.Max((double)value1, (double)value2);
        }

        /// <summary>
        /// Checks if the value is approximate to the given same type input.
        /// This is useful, because floating point operations are mostly not exact, so equality should 
        /// only be checked with some epsillon factor.
        /// </summary>
        /// <param name="value1">The value which is to be extended with this function.</param>
        /// <param name="value2">The value of the same type as the input.</param>
        /// <returns>If the values are equal.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool ApproxEquals(this float value1, float value2)
        {
            // Equals, unlike ==, reports two NaNs as equal. So NaN against NaN returns true here,
            // as do two infinities of the same sign.
            if (value1.Equals(value2))
            {
                return true;
            }

            // Equal infinities already returned true above. This guard stops an infinity from
            // matching a finite number: the difference and the tolerance below would both be
            // infinite, and infinity <= infinity is true.
            if (float.IsInfinity(value1) || float.IsInfinity(value2) || float.IsNaN(value1) || float.IsNaN(value2))
            {
                return false;
            }

            // The factor is float epsilon (2^-23), scaled by both magnitudes plus 10. Near zero
            // the tolerance floors at about 1.19E-06, and it grows with the size of the inputs.
            // Example: 1.0f and 1.000001f differ by about 9.5E-07 against a tolerance of about
            // 1.43E-06, so they match.
            return Math.Abs(value1 - value2) <= 1.1920928955078125E-07 * (Math.Abs(value1) + Math.Abs(value2) + 10.0);
        }

        /// <summary>
        /// Checks if the value is approximate to the given same type input.
        /// This is useful, because floating point operations are mostly not exact, so equality should 
        /// only be checked with some epsillon factor.
        /// </summary>
        /// <param name="value1">The value which is to be extended with this function.</param>
        /// <param name="value2">The value of the same type as the input.</param>
        /// <returns>If the values are equal.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool ApproxEquals(this double value1, double value2)
        {
            // As in the float overload, Equals treats two NaNs as equal and returns true for them.
            if (value1.Equals(value2))
            {
                return true;
            }

            // Same reason as the float overload: without this, an infinity would match any finite
            // value.
            if (double.IsInfinity(value1) || double.IsInfinity(value2) || double.IsNaN(value1) || double.IsNaN(value2))
            {
                return false;
            }

            // Double epsilon (2^-52) with the same scaling, so the floor near zero is about
            // 2.2E-15. Example: 0.1 + 0.2 and 0.3 differ by about 5.6E-17 against a tolerance of
            // about 2.35E-15, so they match.
            return Math.Abs(value1 - value2) <= 2.220446049250313E-16 * (Math.Abs(value1) + Math.Abs(value2) + 10.0);
        }

        /// <summary>
        /// Converts a given byte size to the given format.
        /// </summary>
        /// <param name="size">The size of the file in bytes.</param>
        /// <param name="unit">The format to receive the result in.</param>
        /// <returns>The file size in the given format without the corresponding unit.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToFileSizeFormatWithoutUnit(this long size, FormatFileSizeUnit unit)
        {
            string sizeAsString;
            switch (unit)
            {
                // FormatFileSizeUnit.B shares the value 0 with Bytes, so this case handles both.
                case FormatFileSizeUnit.Bytes:
                    // String.Format uses the current culture, so the decimal separator may be a
                    // comma. Doubles are not rounded to a fixed number of decimals.
                    sizeAsString = String.Format("{0}", size);
                    break;
                case FormatFileSizeUnit.KB:
                    // Each unit step divides by 1024, so 1536 bytes give "1.5".
                    var kb = (double)size / 1024.0;
                    sizeAsString = String.Format("{0}", kb);
                    break;
                case FormatFileSizeUnit.MB:
                    var mb = ((double)size / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", mb);
                    break;
                case FormatFileSizeUnit.GB:
                    var gb = (((double)size / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", gb);
                    break;
                case FormatFileSizeUnit.TB:
                    var tb = ((((double)size / 1024.0) / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", tb);
                    break;
                case FormatFileSizeUnit.PB:
                    var pb = (((((double)size / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", pb);
                    break;
                case FormatFileSizeUnit.EB:
                    var eb = ((((((double)size / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", eb);
                    break;
                case FormatFileSizeUnit.ZB:
                    var zb = (((((((double)size / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", zb);
                    break;
                case FormatFileSizeUnit.YB:
                    var yb = ((((((((double)size / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0) / 1024.0;
                    sizeAsString = String.Format("{0}", yb);
                    break;
                default:
                    // An enum value outside the list prints the plain byte count.
                    sizeAsString = String.Format("{0}", size);
                    break;
            }

            return sizeAsString;
        }

        /// <summary>
        /// Converts a given byte size to the given format.
        /// </summary>
        /// <param name="size">The size of the file in bytes.</param>
        /// <param name="unit">The format to receive the result in.</param>
        /// <returns>The file size in the given format including the corresponding unit for this input value.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToFileSizeFormat(this long size, FormatFileSizeUnit unit)
        {
            // The number text comes from ToFileSizeFormatWithoutUnit, so value, culture and
            // unknown-unit handling match it; only the suffix is added here.
            string sizeAsString = size.ToFileSizeFormatWithoutUnit(unit);
            switch (unit)
            {
                case FormatFileSizeUnit.Bytes:
                    sizeAsString = String.Concat(sizeAsString, " B");
                    break;
                case FormatFileSizeUnit.KB:
                    sizeAsString = String.Concat(sizeAsString, " KB");
                    break;
                case FormatFileSizeUnit.MB:
                    sizeAsString = String.Concat(sizeAsString, " MB");
                    break;
                case FormatFileSizeUnit.GB:
                    sizeAsString = String.Concat(sizeAsString, " GB");
                    break;
                case FormatFileSizeUnit.TB:
                    sizeAsString = String.Concat(sizeAsString, " TB");
                    break;
                case FormatFileSizeUnit.PB:
                    sizeAsString = String.Concat(sizeAsString, " PB");
                    break;
                case FormatFileSizeUnit.EB:
                    sizeAsString = String.Concat(sizeAsString, " EB");
                    break;
                case FormatFileSizeUnit.ZB:
                    sizeAsString = String.Concat(sizeAsString, " ZB");
                    break;
                case FormatFileSizeUnit.YB:
                    sizeAsString = String.Concat(sizeAsString, " YB");
                    break;
                default:
                    // stop the unit to be added when an unknown unit is given
                    break;
            }

            return sizeAsString;
        }

        /// <summary>
        /// Converts a given byte size to the best matching KB, MB, GB output value.
        /// </summary>
        /// <param name="size">The size of the file in bytes.</param>
        /// <returns>The file size in KB, MB or GB as a string.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToFileSizeFormat(this long size)
        {
            string sizeAsString;
            // Negative sizes also take this branch and print as bytes. 999 gives "999 B", and 1536
            // gives "1.5 KB" because the chosen unit divides by 1024.
            if (size < 1000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.B);
            }
            else if (size < 1000000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.KB);
            }
            else if (size < 1000000000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.MB);
            }
            else if (size < 1000000000000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.GB);
            }
            else if (size < 1000000000000000)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.TB);
            }
            else if (size < 1000000000000000000)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.PB);
            }
            else if (size < 1000000000000000000000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.EB);
            }
            else if (size < 1000000000000000000000000.0)
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.ZB);
            }
            else
            {
                sizeAsString = ToFileSizeFormat(size, FormatFileSizeUnit.YB);
            }

            return sizeAsString;
        }
    }
}
