/*
 * Extends ObjectReaderBase with its own private static readonly table.
 */
namespace ObjectReadersAlt {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class ObjectReaderOne : ObjectReaders.ObjectReaderBase {
        
        private static readonly object table;
    }
}
