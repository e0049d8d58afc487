/*
 * Keeps a short lookup table, a byte array, a scale, a flag and a title, and stores the arrays and
 * the title as object that are cast back on each read. GetShort maps a byte value to a table
 * entry, and the other getters return what was stored. The protected constructor leaves every
 * reference field null.
 */
namespace ReaderBases
{
    abstract class LookupReaderBase
    {
        protected object ShortTable;
        protected object ByteData;
        protected float Scale;
        protected bool Flag;
        protected object Title;

        protected LookupReaderBase()
        {
        }

        public LookupReaderBase(short[] shortTable, byte[] byteData, float scale, bool flag, string title)
        {
            ShortTable = shortTable;
            ByteData = byteData;
            Scale = scale;
            Flag = flag;
            Title = title;
        }

        public short GetShort(byte value)
        {
            int index = (int)value & (int)byte.MaxValue;
            // A byte value runs from 0 to 255, so a table with fewer than 256 entries throws
            // IndexOutOfRangeException for high values.
            return ((short[])ShortTable)[index];
        }

        public byte GetByte(int index)
        {
            // Throws if index is negative or past the end of the array.
            return ((byte[])ByteData)[index];
        }

        public float GetScale()
        {
            return Scale;
        }

        public bool GetFlag()
        {
            return Flag;
        }

        public string GetTitle()
        {
            return (string)Title;
        }
    }
}
