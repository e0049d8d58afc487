/*
 * A partial decoder type built on DecoderBase, with a public static int counter and three static
 * readonly tables held as object.
 */
namespace ArrayDecoders {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class IntArrayDecoder : ImageDecoding.DecoderBase {
        
        public static int Counter;
        private static readonly object firstTable;
        private static readonly object secondTable;
        private static readonly object thirdTable;
    }
}
