/*
 * Event data that wraps one value of any type; unlike the old-and-new variant, Data stays writable
 * after construction.
 */
using System;
using System.Diagnostics;

namespace Framework.SystemEx
{

    public class DataEventArgs<TData> : EventArgs
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public TData Data { get; set; }

        public DataEventArgs(TData data = default(TData))
        {
            Data = data;
        }
    }
}
