/*
 * Carries the moment a hot key fired as an event payload. The timestamp is fixed when the object
 * is built and afterwards can only be read through Time.
 */
using System;
using System.Windows.Forms;

namespace Framework.MouseKeyHook.HotKeys
{
    public sealed class HotKeyArgs : System.EventArgs
    {
        /// <summary>
        /// Readonly, so the value the constructor stores cannot change for the life of the object.
        /// </summary>
        private readonly DateTime _time;

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public HotKeyArgs(DateTime triggeredAt)
        {
            this._time = triggeredAt;
        }

        public DateTime Time
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this._time;
            }

        }
    }
}
