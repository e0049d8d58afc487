/*
 * Static helpers that join their arguments with single spaces and pass the text to
 * System.Diagnostics Trace as an error or warning entry.
 */
using System.Diagnostics;

namespace Framework.Utility
{
    public sealed class Log
    {
        public static void E(params object[] objects)
        {
            // string.Join writes null elements as empty strings, so a null argument adds an extra
            // space rather than throwing.
            Trace.TraceError(string.Join(" ", objects));
        }

        public static void W(params object[] objects)
        {
            Trace.TraceWarning(string.Join(" ", objects));
        }

        public Log()
        {
        }
    }
}
