using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Framework.Extension
{
    /// <summary>
    /// Extension methods for common EventHandler types in .NET
    /// </summary>
    public static class EventExt
    {
        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this Action del)
        {
            // del is a parameter, so it holds the value the caller read from the event field
            // before the call. An unsubscribe on another thread after that read cannot make it
            // null between this check and the call below. NoInlining keeps this method in its own
            // call frame, so the check and the call both use that copy rather than fresh reads of
            // the caller's field. A null del means nothing is subscribed, and the method returns
            // without doing anything.
            if (del != null)
            {
                // A multicast delegate calls its targets in the order they subscribed. If one
                // throws, the later targets are not called, and the exception reaches the caller
                // of Raise unwrapped.
                del();
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this CrossAppDomainDelegate del)
        {
            if (del != null)
            {
                del();
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <typeparam name="T">The type of the event arguments.</typeparam>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="arg0">The first argument to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise<T>(this Action<T> del, T arg0)
        {
            if (del != null)
            {
                // arg0 is evaluated once by the caller. Every subscriber receives that same value,
                // and a value type is copied into each call.
                del(arg0);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="args">The arguments to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this AppDomainInitializer del, params string[] args)
        {
            // When no strings are given, params passes an empty array rather than null. An
            // explicit null array is passed on to the initializer as null.
            if (del != null)
            {
                del(args);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="result">The result of the asynchronous operation.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this AsyncCallback del, IAsyncResult result)
        {
            if (del != null)
            {
                // result is passed on without a check, so a null result reaches the callback as
                // null.
                del(result);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this RefreshEventHandler del, RefreshEventArgs e)
        {
            if (del != null)
            {
                // This handler type takes no sender. Every subscriber receives the same e.
                del(e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="arg0">The first argument to pass to the event handler.</param>
        /// <param name="arg1">The second argument to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise<T0, T1>(this Action<T0, T1> del, T0 arg0, T1 arg1)
        {
            if (del != null)
            {
                del(arg0, arg1);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="args">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this AssemblyLoadEventHandler del, object sender, AssemblyLoadEventArgs args)
        {
            if (del != null)
            {
                del(sender, args);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this AddingNewEventHandler del, object sender, AddingNewEventArgs e)
        {
            if (del != null)
            {
                // Subscribers share e, so an object one of them assigns to e.NewObject can be
                // replaced by a later one. The caller sees the last assignment.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this AsyncCompletedEventHandler del, object sender, AsyncCompletedEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this CancelEventHandler del, object sender, CancelEventArgs e)
        {
            if (del != null)
            {
                // Every subscriber gets the same e, so each one sees Cancel as the earlier ones
                // left it, and the last write wins. The caller reads e.Cancel after this returns.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this CollectionChangeEventHandler del, object sender, CollectionChangeEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this DoWorkEventHandler del, object sender, DoWorkEventArgs e)
        {
            if (del != null)
            {
                // Handlers report back through e.Result and e.Cancel on the shared e. The caller
                // reads them only after every subscriber has run.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this HandledEventHandler del, object sender, HandledEventArgs e)
        {
            if (del != null)
            {
                // All subscribers share the same e. A later subscriber sees Handled as an earlier
                // one set it and may overwrite it. The caller reads the final value after this
                // returns.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this ListChangedEventHandler del, object sender, ListChangedEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this ProgressChangedEventHandler del, object sender, ProgressChangedEventArgs e)
        {
            if (del != null)
            {
                // e is shared by all subscribers and is passed on without a check, including when
                // it is null.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this PropertyChangedEventHandler del, object sender, PropertyChangedEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this PropertyChangingEventHandler del, object sender, PropertyChangingEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this RunWorkerCompletedEventHandler del, object sender, RunWorkerCompletedEventArgs e)
        {
            if (del != null)
            {
                // Handlers read e.Result and e.Error from the same e. Neither e nor sender is
                // checked before the call.
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="args">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this ConsoleCancelEventHandler del, object sender, ConsoleCancelEventArgs args)
        {
            if (del != null)
            {
                // Any subscriber may set args.Cancel, and later ones may change it again. The
                // caller sees only the value left after all of them have run.
                del(sender, args);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this KeyEventHandler del, object sender, KeyEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this MouseEventHandler del, object sender, MouseEventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this EventHandler del, object sender, EventArgs e)
        {
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="e">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise<T>(this EventHandler<T> del, object sender, T e) where T : EventArgs
        {
            // T is limited to EventArgs and its subclasses. Neither sender nor e is checked, so
            // null values reach the handlers as they are.
            if (del != null)
            {
                del(sender, e);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="args">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this ResolveEventHandler del, object sender, ResolveEventArgs args)
        {
            if (del != null)
            {
                // The Assembly each handler returns is dropped here, so this raise cannot hand a
                // resolved assembly back to its caller.
                del(sender, args);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="sender">The object which raised the event.</param>
        /// <param name="args">The event data.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise(this UnhandledExceptionEventHandler del, object sender, UnhandledExceptionEventArgs args)
        {
            if (del != null)
            {
                // Any exception a subscriber throws here propagates to the caller and stops the
                // remaining subscribers from running.
                del(sender, args);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="arg0">The first argument to pass to the event handler.</param>
        /// <param name="arg1">The second argument to pass to the event handler.</param>
        /// <param name="arg2">The third argument to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise<T0, T1, T2>(this Action<T0, T1, T2> del, T0 arg0, T1 arg1, T2 arg2)
        {
            if (del != null)
            {
                del(arg0, arg1, arg2);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="arg0">The first argument to pass to the event handler.</param>
        /// <param name="arg1">The second argument to pass to the event handler.</param>
        /// <param name="arg2">The third argument to pass to the event handler.</param>
        /// <param name="arg3">The fourth argument to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Raise<T, T1, T2, T3>(this Action<T, T1, T2, T3> del, T arg0, T1 arg1, T2 arg2, T3 arg3)
        {
            if (del != null)
            {
                del(arg0, arg1, arg2, arg3);
            }
        }

        /// <summary>
        /// Invokes the event handler in a thread-safe manner.
        /// </summary>
        /// <param name="del">The event handler to raise.</param>
        /// <param name="args">The arguments to pass to the event handler.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void RaiseAny(this Delegate del, params object[] args)
        {
            // When no arguments are given, args is an empty array, which matches a parameterless
            // delegate. Any value the targets return is dropped.
            if (del != null)
            {
                // DynamicInvoke binds the arguments only at run time. If the count or types do not
                // match the delegate's signature, it throws here rather than failing to compile.
                // An exception thrown by a target reaches the caller wrapped in
                // TargetInvocationException, unlike in the typed overloads above.
                del.DynamicInvoke(args);
            }
        }
    }
}
