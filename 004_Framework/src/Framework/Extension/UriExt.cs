/*
 * Clears two bits of the Uri's private m_Flags field through reflection, then returns the same
 * instance so the call can be chained.
 */
using System;
using System.Reflection;

namespace Framework.Extension
{
    public static class UriExt
    {
        static readonly FieldInfo flagsField = typeof(Uri).GetField("m_Flags", BindingFlags.NonPublic | BindingFlags.Instance);
        public static Uri ForceCanonical(this Uri uri)
        {
            if (uri != null)
            {
                try
                {
                    // The value is discarded; reading it first makes the Uri evaluate its path
                    // before the flags change.
                    string test = uri.PathAndQuery;
                    ulong flags = (ulong)flagsField.GetValue(uri);
                    // Masking with ~0x30 clears only those two bits and keeps every other flag.
                    flagsField.SetValue(uri, flags & ~0x30UL);
                }
                catch
                {}
            }

            return uri;
        }
    }
}
