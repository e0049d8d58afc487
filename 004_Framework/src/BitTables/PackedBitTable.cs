namespace BitTables
{
    /// <summary>
    /// A table of fixed-width unsigned entries packed into bytes, lowest bit first.
    /// </summary>
    internal class PackedBitTable
    {
        private readonly byte[] data;
        private readonly int bitsPerEntry;

        public PackedBitTable(byte[] data, int bitsPerEntry)
        {
            this.data = data;
            this.bitsPerEntry = bitsPerEntry;
        }

        public int ReadEntry(int index)
        {
            int value = 0;
            long bit = (long)index * bitsPerEntry;
            for (int i = 0; i < bitsPerEntry; i++, bit++)
            {
                value |= ((data[bit >> 3] >> (int)(bit & 7)) & 1) << i;
            }
            return value;
        }
    }
}
