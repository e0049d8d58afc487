/*
 * Wraps one user32 call, GetSystemMetrics, behind two static accessors. Each accessor passes its
 * own fixed index and returns the integer unchanged, with no caching, so every call queries the
 * system anew.
 */
using System.Windows.Forms;

namespace SystemMetrics
{
    static class DragMetrics
    {
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern int GetSystemMetrics(int nIndex);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static int GetDragWidth()
        {
            // The raw result, zero included, goes straight to the caller.
            return GetSystemMetrics(68);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static int GetDragHeight()
        {
            return GetSystemMetrics(69);
        }
    }
}
