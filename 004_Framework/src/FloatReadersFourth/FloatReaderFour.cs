/*
 * Extends FloatReaderOne with its own private static readonly table, separate from the base's
 * private one.
 */
namespace FloatReadersFourth {
    using ReaderBases;
    using FloatReaders;
    
    
    internal partial class FloatReaderFour : FloatReaders.FloatReaderOne {
        
        private static readonly object table;
    }
}
