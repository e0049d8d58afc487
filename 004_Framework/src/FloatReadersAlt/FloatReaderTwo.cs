/*
 * A partial LookupReaderBase subtype with a public static float and one static readonly table.
 * FloatReaderFive extends it.
 */
namespace FloatReadersAlt {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class FloatReaderTwo : ReaderBases.LookupReaderBase {
        
        public static float Scale3;
        private static readonly object table;
    }
}
