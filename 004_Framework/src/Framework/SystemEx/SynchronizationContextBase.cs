/*
 * Runs delegates either directly on the calling thread or through a wrapped
 * SynchronizationContext, in blocking (Send) or queued (Post) form. Each method reads the context
 * at call time, so changing the SynchronizationContext property affects later calls at once.
 * Overloads take a parameterless action, a typed action with state, or an object action with
 * state.
 */
using System;
using System.Threading;

namespace Framework.SystemEx
{
    public class SynchronizationContextBase : ISynchronizationContext
    {
        public SynchronizationContext SynchronizationContext { get; set; }

        public SynchronizationContextBase(
            SynchronizationContext synchronizationContext)
        {
            SynchronizationContext = synchronizationContext;
        }

        /// <summary>
        /// Send blocks until the context has run the action, so the caller sees its effects when
        /// this returns.
        /// </summary>
        public void ExecuteSend(Action action)
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            // With no context, Send and Post both run the action inline, which makes Post
            // synchronous in that case.
            if (isOutSideSyncCtx)
            {
                action.Invoke();
            }
            else
                SynchronizationContext.Send(
                    (a) => action(),
                    null);
        }

        public void ExecutePost(Action action)
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            if (isOutSideSyncCtx)
            {

                action.Invoke();
            }
            else
            {
                // Post queues the action and returns without waiting for it to run.
                SynchronizationContext.Post(
                    (a) => action(),
                    null);

            }
        }

        /// <summary>
        /// The state travels as object through the context and is cast back to T inside the
        /// callback; a value-type T is boxed on the way.
        /// </summary>
        public void ExecuteSend<T>(Action<T> action, T state = default(T))
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            if (isOutSideSyncCtx)
                action.Invoke(state);
            else
                SynchronizationContext.Send(
                    (a) => action((T)a),
                    state);
        }

        public void ExecutePost<T>(Action<T> action, T state = default(T))
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            if (isOutSideSyncCtx)
                action.Invoke(state);
            else
                SynchronizationContext.Post(
                    (a) => action((T)a),
                    state);
        }

        /// <summary>
        /// This object-typed variant hands the state through unchanged, with no cast.
        /// </summary>
        public void ExecuteSend(Action<object> action, object state = null)
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            if (isOutSideSyncCtx)
                action.Invoke(state);
            else
                SynchronizationContext.Send(
                    (a) => action(a),
                    state);
        }

        public void ExecutePost(Action<object> action, object state = null)
        {
            // Check whether a SynchronizationContext is assigned
            var isOutSideSyncCtx = (null == this.SynchronizationContext);

            if (isOutSideSyncCtx)
                action.Invoke(state);
            else
                SynchronizationContext.Post(
                    (a) => action(a),
                    state);
        }

    }
}
