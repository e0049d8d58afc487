// Stand-in for the obfuscator's run-time string table (Localization.StringLookup and the
// int.TtS() look-up over the same table). The real table is hidden; this stand-in decodes
// nothing and returns the placeholder "[string N]", N the id in decimal.
using System.Globalization;

namespace Localization
{
    internal static class StringLookup
    {
        internal static string GetString(int id)
        {
            return "[string " + id.ToString(CultureInfo.InvariantCulture) + "]";
        }
    }
}

namespace Framework
{
    internal static class StringLookupExt
    {
        internal static string TtS(this int id)
        {
            return Localization.StringLookup.GetString(id);
        }
    }
}
