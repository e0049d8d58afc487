/*
 * A partial LookupReaderBase subtype with a public static float ratio and one static readonly
 * table.
 */
namespace FloatReaders {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class FloatReaderOne : ReaderBases.LookupReaderBase {
        
        public static float Ratio;
        private static readonly object table;
    }
}
