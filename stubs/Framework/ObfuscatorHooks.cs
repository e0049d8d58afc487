// Stand-ins for the hooks the obfuscator injected into the code (RuntimeSupport's
// NoOperation and the per-class NttxSWu32xOAc7ZvDNT / TsMjX5eiI9n3dIIqxB2 calls).
// They do nothing.
namespace RuntimeSupport
{
    internal static class DcidDumUrDg8T1uIilo
    {
        internal static void NoOperation()
        {
        }
    }
}

namespace BinaryIO
{
    internal partial class BinaryStreamAdapter
    {
        private static void NttxSWu32xOAc7ZvDNT(object instance)
        {
        }
    }
}

namespace Framework.Extension
{
    public partial struct ArcRadius
    {
        public partial class Converter
        {
            private static void TsMjX5eiI9n3dIIqxB2(object instance)
            {
            }
        }
    }
}
