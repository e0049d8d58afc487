/*
 * Turns a body that expects a reference to "itself" into an ordinary delegate, so an anonymous
 * lambda can recurse, for actions and functions of one to six arguments. Each overload returns a
 * wrapper delegate that, on every invocation, calls the same overload again to obtain a self
 * delegate and passes it to the body. Actions accept two body shapes: one taking self plus the
 * arguments, and one taking self and returning the action to run; functions use only the second
 * shape.
 */
using System;
using System.Runtime.CompilerServices;

namespace Framework.Extension
{
	public static class Recursion
	{
		/// <summary>
		/// The inner CreateRecursionAction(f) call sits inside the lambda, so it runs only when the
		/// wrapper is invoked; building the wrapper returns at once instead of recursing forever.
		/// </summary>
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T> CreateRecursionAction<T> (this Action<Action<T>, T> f)
		{
			// Every recursive call through self adds a wrapper frame and a body frame and
			// allocates a new closure, so deep recursion exhausts the stack sooner than a plain
			// method would; the body alone decides when to stop.
			return (x) => f (CreateRecursionAction (f), x);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2> CreateRecursionAction<T1, T2> (this Action<Action<T1, T2>, T1, T2> f)
		{
			return (x, y) => f (CreateRecursionAction (f), x, y);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3> CreateRecursionAction<T1, T2, T3> (this Action<Action<T1, T2, T3>, T1, T2, T3> f)
		{
			return (x, y, z) => f (CreateRecursionAction (f), x, y, z);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4> CreateRecursionAction<T1, T2, T3, T4> (this Action<Action<T1, T2, T3, T4>, T1, T2, T3, T4> f)
		{
			return (x, y, z, a) => f (CreateRecursionAction (f), x, y, z, a);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4, T5> CreateRecursionAction<T1, T2, T3, T4, T5> (this Action<Action<T1, T2, T3, T4, T5>, T1, T2, T3, T4, T5> f)
		{
			return (x, y, z, a, b) => f (CreateRecursionAction (f), x, y, z, a, b);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4, T5, T6> CreateRecursionAction<T1, T2, T3, T4, T5, T6> (this Action<Action<T1, T2, T3, T4, T5, T6>, T1, T2, T3, T4, T5, T6> f)
		{
			return (x, y, z, a, b, c) => f (CreateRecursionAction (f), x, y, z, a, b, c);
		}
		/// <summary>
		/// Here f receives self and must return the action to run; f is called anew on every
		/// invocation, so anything f builds before returning that action is rebuilt at each level.
		/// </summary>
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T> CreateRecursionAction<T> (this Func<Action<T>, Action<T>> f)
		{
			return (x) => f (CreateRecursionAction (f)) (x);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2> CreateRecursionAction<T1, T2> (this Func<Action<T1, T2>, Action<T1, T2>> f)
		{
			return (x, y) => f (CreateRecursionAction (f)) (x, y);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3> CreateRecursionAction<T1, T2, T3> (this Func<Action<T1, T2, T3>, Action<T1, T2, T3>> f)
		{
			return (x, y, z) => f (CreateRecursionAction (f)) (x, y, z);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4> CreateRecursionAction<T1, T2, T3, T4> (this Func<Action<T1, T2, T3, T4>, Action<T1, T2, T3, T4>> f)
		{
			return (x, y, z, a) => f (CreateRecursionAction (f)) (x, y, z, a);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4, T5> CreateRecursionAction<T1, T2, T3, T4, T5> (this Func<Action<T1, T2, T3, T4, T5>, Action<T1, T2, T3, T4, T5>> f)
		{
			return (x, y, z, a, b) => f (CreateRecursionAction (f)) (x, y, z, a, b);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Action<T1, T2, T3, T4, T5, T6> CreateRecursionAction<T1, T2, T3, T4, T5, T6> (this Func<Action<T1, T2, T3, T4, T5, T6>, Action<T1, T2, T3, T4, T5, T6>> f)
		{
			return (x, y, z, a, b, c) => f (CreateRecursionAction (f)) (x, y, z, a, b, c);
		}
		/// <summary>
		/// Example: with body self =&gt; n =&gt; n &lt;= 1 ? 1 : n * self(n - 1), calling the
		/// result with 3 evaluates 3 * self(2), then 2 * self(1), which returns 1, giving 6.
		/// </summary>
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T, TResult> CreateRecursionFunction<T, TResult> (this Func<Func<T, TResult>, Func<T, TResult>> f)
		{
			return (x) => f (CreateRecursionFunction (f)) (x);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T1, T2, TResult> CreateRecursionFunction<T1, T2, TResult> (this Func<Func<T1, T2, TResult>, Func<T1, T2, TResult>> f)
		{
			return (x, y) => f (CreateRecursionFunction (f)) (x, y);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T1, T2, T3, TResult> CreateRecursionFunction<T1, T2, T3, TResult> (this Func<Func<T1, T2, T3, TResult>, Func<T1, T2, T3, TResult>> f)
		{
			return (x, y, z) => f (CreateRecursionFunction (f)) (x, y, z);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T1, T2, T3, T4, TResult> CreateRecursionFunction<T1, T2, T3, T4, TResult> (this Func<Func<T1, T2, T3, T4, TResult>, Func<T1, T2, T3, T4, TResult>> f)
		{
			return (x, y, z, a) => f (CreateRecursionFunction (f)) (x, y, z, a);
		}
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T1, T2, T3, T4, T5, TResult> CreateRecursionFunction<T1, T2, T3, T4, T5, TResult> (this Func<Func<T1, T2, T3, T4, T5, TResult>, Func<T1, T2, T3, T4, T5, TResult>> f)
		{
			return (x, y, z, a, b) => f (CreateRecursionFunction (f)) (x, y, z, a, b);
		}
		/// <summary>
		/// Arities stop at six parameters; a body needing more must group its arguments, for
		/// example in a tuple, and use a smaller overload.
		/// </summary>
		[MethodImpl (MethodImplOptions.NoInlining)] public static Func<T1, T2, T3, T4, T5, T6, TResult> CreateRecursionFunction<T1, T2, T3, T4, T5, T6, TResult> (this Func<Func<T1, T2, T3, T4, T5, T6, TResult>, Func<T1, T2, T3, T4, T5, T6, TResult>> f)
		{
			return (x, y, z, a, b, c) => f (CreateRecursionFunction (f)) (x, y, z, a, b, c);
		}
	}
}
