/*
 * A partial decoder type built on DecoderBase, with a public static int total and three static
 * readonly tables typed as object.
 */
namespace ArrayDecodersAlt {
    using ReaderBases;
    using ObjectReaders;
    
    
    internal partial class IntArrayDecoderAlt : ImageDecoding.DecoderBase {
        
        public static int Total;
        private static readonly object firstTable;
        private static readonly object secondTable;
        private static readonly object thirdTable;
    }
}
