/*
 * A partial LookupReaderBase subtype with a public static float and two static readonly tables
 * typed as object.
 */
namespace FloatReadersThird {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class FloatReaderThree : ReaderBases.LookupReaderBase {
        
        public static float Scale2;
        private static readonly object firstTable;
        private static readonly object secondTable;
    }
}
