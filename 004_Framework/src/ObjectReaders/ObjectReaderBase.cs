/*
 * A partial LookupReaderBase subtype with a static float ratio and one table. ObjectReaderOne
 * through ObjectReaderFive derive from it.
 */
namespace ObjectReaders {
    using ReaderBases;
    
    
    internal partial class ObjectReaderBase : ReaderBases.LookupReaderBase {
        
        public static float Ratio;
        private static readonly object table;
    }
}
