/*
 * Extends ObjectReaderBase with its own private static readonly table, apart from the base's.
 */
namespace ObjectReadersFourth {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class ObjectReaderThree : ObjectReaders.ObjectReaderBase {
        
        private static readonly object table;
    }
}
