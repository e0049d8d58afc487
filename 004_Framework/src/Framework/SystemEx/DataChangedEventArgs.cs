/*
 * Event data that carries an old and a new value, each of its own type, both fixed once
 * constructed because their setters are private.
 */
using System;
using System.Diagnostics;

namespace Framework.SystemEx
{
    public class DataChangedEventArgs<TOld, TNew> : EventArgs
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public TOld OldData { get; private set; }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public TNew NewData { get; private set; }

        /// <summary>
        /// Either argument may be omitted, which leaves that property at its type's default, such
        /// as null or zero.
        /// </summary>
        public DataChangedEventArgs(TOld oldData = default(TOld), TNew newData = default(TNew))
        {
            this.OldData = oldData;
            this.NewData = newData;
        }
    }
}
