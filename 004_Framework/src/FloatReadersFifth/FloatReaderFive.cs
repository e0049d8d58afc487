/*
 * Extends FloatReaderTwo with its own private static readonly table, separate from the base's
 * private one.
 */
namespace FloatReadersFifth {
    using ReaderBases;
    using FloatReadersAlt;
    
    
    internal partial class FloatReaderFive : FloatReadersAlt.FloatReaderTwo {
        
        private static readonly object table;
    }
}
