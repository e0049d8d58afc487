namespace ReaderBases
{
    /// <summary>
    /// Fields are stored as object and cast on each read, so a wrong type fails only on access.
    /// </summary>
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
            // The index is 0 to 255; a ShortTable with fewer than 256 entries throws for high
            // codes.
            int num = (int)value & (int)byte.MaxValue;
            short num1 = ((short[])ShortTable)[num];
            return num1;
        }

        public byte GetByte(int index)
        {
            // A negative or too-large index throws IndexOutOfRangeException.
            byte num = ((byte[])ByteData)[index];
            return num;
        }

        public float GetScale()
        {
            float num = Scale;
            return num;
        }

        public bool GetFlag()
        {
            bool flag = Flag;
            return flag;
        }

        public string GetTitle()
        {
            string str = (string)Title;
            return str;
        }
    }
}
