/*
 * Keeps two packed bit tables, a row stride, an offset array and a label as object fields, and
 * casts each one back when it is read. LookupByte indexes the source table with a byte value.
 * LookupIndexed flattens a column and row into an index for the target table. Only the full
 * constructor fills these fields, so a lookup on an instance made through the protected one meets
 * null.
 */
namespace ImageDecoding
{
    abstract class DecoderBase
    {
        public static int StaticZero = 0;
        public static int StaticOne = 1;
        public static int StaticTwo = 2;
        protected object Source;
        protected int Stride;
        protected object Target;
        protected object Offsets;
        protected object Label;

        protected DecoderBase()
        {
        }

        public DecoderBase(BitTables.PackedBitTable source, int stride, BitTables.PackedBitTable target, int[] offsets, string label)
        {
            Source = source;
            Stride = stride;
            Target = target;
            Offsets = offsets;
            Label = label;
        }

        public int LookupByte(byte value)
        {
            int index = (int)value & (int)byte.MaxValue;
            return ((BitTables.PackedBitTable)Source).ReadEntry(index);
        }

        public int LookupIndexed(int column, int row)
        {
            // With stride 10, column 3 and row 2 the index is 23. If the arithmetic overflows,
            // checked throws OverflowException instead of wrapping.
            int index = checked(row * Stride + column);
            return ((BitTables.PackedBitTable)Target).ReadEntry(index);
        }

        public int GetOffset(int index)
        {
            // Throws if index is outside the array, and throws NullReferenceException when Offsets
            // was never set.
            return ((int[])Offsets)[index];
        }

        public string GetLabel()
        {
            return (string)Label;
        }
    }
}
