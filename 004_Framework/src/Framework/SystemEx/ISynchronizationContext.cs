/*
 * A type that owns a SynchronizationContext and can run an action synchronously through it, with
 * or without a state argument.
 */
using System;
using System.Threading;

namespace Framework.SystemEx
{
    public interface ISynchronizationContext
    {
        SynchronizationContext SynchronizationContext { get; }

        void ExecuteSend(Action action);

        void ExecuteSend<T>(Action<T> action, T state = default(T));
    }
}
