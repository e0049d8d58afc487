/*
 * Extension methods over sequences that add items to collections or binding sources, run an action
 * on each item, compare two sequences, insert, swap, drop, keep or group items, and search by
 * position. Most transforms are iterators, so their argument checks and their reading of the
 * source happen only when the result is enumerated. ForEach, the Add helpers, the searches and the
 * boolean tests run at once. ForEach is the loop under the Add helpers and ToBlockingCollection,
 * and the nested comparer helper backs the delegate-based Distinct overloads.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Framework.Extension
{
    public static class IEnumerableExt
    {
        /// <summary>
        /// Adds each item in order through ICollection.Add via ForEach, so a null objects sequence
        /// throws ArgumentNullException naming "source" before anything is added.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void AddRanges<TCollection, TItem>(this TCollection list, IEnumerable<TItem> objects)
            where TCollection : ICollection<TItem>
        {
            objects.ForEach(item => list.Add(item));
        }

        /// <summary>
        /// Adds each item to the binding source one at a time through ForEach; if objects is null,
        /// ForEach throws first and nothing is added.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void AddRangeObjects<TBindingSource, TItem>(this TBindingSource bindingSource, IEnumerable<TItem> objects)
            where TBindingSource : BindingSource
        {
            objects.ForEach(item => bindingSource.Add(item));
        }

        /// <summary>
        /// Fills a BlockingCollection made with the default constructor, which is unbounded, is
        /// backed by a ConcurrentQueue and keeps source order. CompleteAdding is not called, so a
        /// consumer draining it with GetConsumingEnumerable keeps waiting after the last item.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static BlockingCollection<TSource> ToBlockingCollection<TSource>(this IEnumerable<TSource> source)
        {
            var collection = new BlockingCollection<TSource>();
            source.ForEach(collection.Add);
            return collection;
        }

        /// <summary>
        /// Runs eagerly: both arguments are checked at the call, and the whole source is enumerated
        /// before returning. The enumerator is disposed even if action throws.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ForEach<TSource>(this IEnumerable<TSource> source, Action<TSource> action)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (ReferenceEquals(action, null))
                throw new ArgumentNullException("action");

            using (IEnumerator<TSource> enumerator = source.GetEnumerator())
                while (enumerator.MoveNext())
                    action(enumerator.Current);
        }

        /// <summary>
        /// Passes each item with a zero-based position counted here rather than taken from the
        /// source, so it works on any sequence; for a, b, c the action sees (a,0), (b,1), (c,2).
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ForEach<TSource>(this IEnumerable<TSource> source, Action<TSource, int> action)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (action == null)
                throw new ArgumentNullException("action");

            var i = 0;
            using (IEnumerator<TSource> enumerator = source.GetEnumerator())
                while (enumerator.MoveNext())
                    action(enumerator.Current, i++);
        }

        /// <summary>
        /// Walks first and advances second in step, returning false as soon as second runs out or a
        /// pair fails comparer. Items left over in second are never read, so [1,2] against [1,2,3]
        /// with equality returns true, while [1,2,3] against [1,2] returns false. Two empty
        /// sequences return true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool SequenceMatch<TSource1, TSource2>(this IEnumerable<TSource1> first, IEnumerable<TSource2> second,
                                                             Func<TSource1, TSource2, bool> comparer)
        {
            if (first == null)
                throw new ArgumentNullException("first");

            if (second == null)
                throw new ArgumentNullException("second");

            if (comparer == null)
                throw new ArgumentNullException("comparer");

            using (IEnumerator<TSource1> e1 = first.GetEnumerator())
            using (IEnumerator<TSource2> e2 = second.GetEnumerator())
                while (e1.MoveNext())
                    if (!(e2.MoveNext() && comparer(e1.Current, e2.Current)))
                        return false;

            return true;
        }

        /// <summary>
        /// The accumulator already includes the current item when predicate is tested, and the item
        /// that fails is not yielded. With seed 0, summing, predicate acc &lt;= 5 and source 2,3,4:
        /// 2 gives 2, 3 gives 5, 4 gives 9 and stops, so the result is 2,3.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> TakeWhileAggregate<TSource, TAccumulate>(this IEnumerable<TSource> source, TAccumulate seed,
                                                                                    Func<TAccumulate, TSource, TAccumulate> func, Func<TAccumulate, bool> predicate)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            var accumulate = seed;
            foreach (var item in source)
            {
                accumulate = func(accumulate, item);
                if (!predicate(accumulate))
                    yield break;
                yield return item;
            }
        }

        /// <summary>
        /// Streams items before the smaller index and buffers those from min up to max-1. At max it
        /// emits that item, then the buffer after its first entry, then that first entry. For
        /// a,b,c,d,e with indexes 1 and 3 the buffer holds b,c and the output is a,d,c,b,e. The
        /// order of the two index arguments does not matter, since min and max are taken.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> Swap<TSource>(this IEnumerable<TSource> source, int index1, int index2)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            // Equal indexes need no swap, so the source is copied through unchanged.
            if (index1 == index2)
            {
                using (var s = source.GetEnumerator())
                    while (s.MoveNext())
                        yield return s.Current;

                yield break;
            }

            var min = Math.Min(index1, index2);
            var max = Math.Max(index1, index2);
            var buffer = new List<TSource>();
            var i = -1;

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                {
                    var item = s.Current;
                    i++;

                    if (i >= max)
                    {
                        yield return item;

                        if (buffer != null)
                        {
                            foreach (var o in buffer.Skip(1))
                                yield return o;

                            yield return buffer[0];
                            // Setting buffer to null after the flush makes every later item take
                            // the plain pass-through path.
                            buffer = null;
                        }
                    }
                    else if (i < min)
                    {
                        yield return item;
                    }
                    else if (buffer != null)
                    {
                        buffer.Add(item);
                    }
                }
        }

        /// <summary>
        /// Builds IEqualityComparer instances from delegates, either comparing a selected key or
        /// calling equality and hash functions directly.
        /// </summary>
        public static class EqualityComparerHelper<TSource>
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            public static IEqualityComparer<TSource> CreateComparer<TKey>(Func<TSource, TKey> keySelector, IEqualityComparer<TKey> comparer = null)
            {
                return new DelegateEqualityComparer<TKey>(keySelector, comparer);
            }

            [MethodImpl(MethodImplOptions.NoInlining)]
            public static IEqualityComparer<TSource> CreateComparer(Func<TSource, TSource, bool> equals, Func<TSource, int> getHashCode = null)
            {
                return new DelegateEqualityComparer<TSource>(equals, getHashCode);
            }

            #region Nested type: DelegateEqualityComparer

            /// <summary>
            /// One class serves both factories. The key constructor sets KeySelector and
            /// innerComparer, and the delegate constructor sets equalsFunc and hashFunc. The unused
            /// pair stays null, and Equals and GetHashCode choose their path by testing which pair
            /// is set.
            /// </summary>
            private class DelegateEqualityComparer<TComparer> : IEqualityComparer<TSource>
            {
                protected readonly IEqualityComparer<TComparer> innerComparer;
                protected readonly Func<TSource, TSource, bool> equalsFunc;
                protected readonly Func<TSource, int> hashFunc;
                protected readonly Func<TSource, TComparer> KeySelector;

                [MethodImpl(MethodImplOptions.NoInlining)]
                public DelegateEqualityComparer(Func<TSource, TComparer> keySelector, IEqualityComparer<TComparer> comparer = null)
                {
                    // Without a comparer, keys are compared with
                    // EqualityComparer<TComparer>.Default.
                    innerComparer = comparer ?? EqualityComparer<TComparer>.Default;
                    KeySelector = keySelector;
                    equalsFunc = null;
                    hashFunc = null;
                }

                [MethodImpl(MethodImplOptions.NoInlining)]
                public DelegateEqualityComparer(Func<TSource, TSource, bool> equals, Func<TSource, int> getHashCode)
                {
                    equalsFunc = equals;
                    hashFunc = getHashCode;
                    innerComparer = null;
                    KeySelector = null;
                }

                [MethodImpl(MethodImplOptions.NoInlining)]
                public virtual bool Equals(TSource x, TSource y)
                {
                    // For reference types, the same instance or two nulls are equal and a single
                    // null is unequal, so the key selector and equals delegate never receive null.
                    // Value types skip this check.
                    if (!typeof (TSource).IsValueType)
                    {
                        if (ReferenceEquals(x, y))
                            return true;

                        if (ReferenceEquals(x, null) || ReferenceEquals(y, null))
                            return false;
                    }

                    if (!ReferenceEquals(KeySelector, null))
                        return innerComparer.Equals(KeySelector(x), KeySelector(y));

                    // If equalsFunc is also null, this falls back to object.Equals, which calls
                    // the item's own Equals override.
                    return ReferenceEquals(equalsFunc, null) ? object.Equals(x, y) : equalsFunc(x, y);
                }

                /// <summary>
                /// Follows the same order as Equals: null first, then the key selector, then the
                /// hash delegate. Without one, every item shares a hash, so equalsFunc decides.
                /// </summary>
                [MethodImpl(MethodImplOptions.NoInlining)]
                public virtual int GetHashCode(TSource source)
                {
                    if (!typeof (TSource).IsValueType)
                        if (ReferenceEquals(source, null))
                            return RuntimeHelpers.GetHashCode(null);

                    // Hashing the selected key with the same innerComparer that Equals uses keeps
                    // the hashes equal whenever the keys compare equal.
                    if (!ReferenceEquals(KeySelector, null))
                        return innerComparer.GetHashCode(KeySelector(source));

                    return ReferenceEquals(hashFunc, null) ? 0 : hashFunc(source);
                }
            }

            #endregion
        }

        /// <summary>
        /// Reads at most one element through Cast and Any, so a long or lazy sequence is not walked
        /// in full; a null source returns true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsNullOrEmpty(this IEnumerable source)
        {
            return ReferenceEquals(source, null) || !source.Cast<object>().Any();
        }

        /// <summary>
        /// Treats a sequence as blank when it is null or empty, or when every item is null or is
        /// itself a blank sequence, checked recursively. An item that is not a sequence counts only
        /// when null, so a list holding an empty list and a null returns true, while any non-null
        /// plain item makes it false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsNullOrWhiteSpace(this IEnumerable source)
        {
            return source == null || source.Cast<object>().All(o =>
            {
                var enumerable = o as IEnumerable;
                return enumerable != null ? enumerable.IsNullOrWhiteSpace() : o == null;
            });
        }

        /// <summary>
        /// Yields head first, then the source. Because this is an iterator, the null check runs on
        /// first enumeration, not at the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> AddHead<TSource>(this IEnumerable<TSource> source, TSource head)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            yield return head;

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                    yield return s.Current;
        }

        /// <summary>
        /// Yields the whole source and then tail, so tail appears only after the source has been
        /// read to its end.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> AddTail<TSource>(this IEnumerable<TSource> source, TSource tail)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                    yield return s.Current;

            yield return tail;
        }

        /// <summary>
        /// Take stops reading after count items, so a long source is not walked in full. A count of
        /// zero returns true, and a negative count returns false because Take then yields nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool ContainsAtLeast<TSource>(this IEnumerable<TSource> source, int count)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            return source.Take(count).Select(t => t).Count() == count;
        }

        /// <summary>
        /// Yields arrays of exactly count slots; for five items with count 2 the groups are [a,b],
        /// [c,d] and [e, default]. A fresh array is made after each yield, so groups already handed
        /// out are not overwritten.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource[]> GroupEvery<TSource>(this IEnumerable<TSource> source, int count)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            // A zero or negative count is rejected only on first enumeration, because the method
            // is an iterator.
            if (count <= 0)
                throw new ArgumentOutOfRangeException("source");

            var length = 0;
            var group = new TSource[count];

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                {
                    group[length++] = s.Current;

                    if (length == count)
                    {
                        yield return group;
                        length = 0;
                        group = new TSource[count];
                    }
                }

            // A trailing partial group is still returned, and its unfilled slots hold
            // default(TSource).
            if (length != 0)
                yield return group;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int IndexOf<TSource>(this IEnumerable<TSource> source, TSource value)
        {
            return IndexOf(source, value, EqualityComparer<TSource>.Default);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int IndexOf<TSource>(this IEnumerable<TSource> source, TSource value, IEqualityComparer<TSource> comparer)
        {
            return IndexOf(source, value, 0, comparer);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int IndexOf<TSource>(this IEnumerable<TSource> source, TSource value, int startIndex)
        {
            return IndexOf(source, value, startIndex, EqualityComparer<TSource>.Default);
        }

        /// <summary>
        /// Counts every element from zero but tests only from startIndex on, so the result is a
        /// position in the whole sequence, and a negative startIndex acts like zero. It stops at
        /// the first match and returns -1 when none is found.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int IndexOf<TSource>(this IEnumerable<TSource> source, TSource value, int startIndex, IEqualityComparer<TSource> comparer)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            var i = 0;

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                {
                    var match = (i >= startIndex) && comparer.Equals(s.Current, value);
                    if (match)
                        return i;
                    i++;
                }

            return -1;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LastIndexOf<TSource>(this IEnumerable<TSource> source, TSource value)
        {
            return LastIndexOf(source, value, EqualityComparer<TSource>.Default);
        }

        /// <summary>
        /// Reverse buffers the whole source, and the array is scanned from the original end while i
        /// counts down from the last original index. For a,b,a searching for a, the reversed array
        /// is a,b,a and the first hit is at i = 2.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int LastIndexOf<TSource>(this IEnumerable<TSource> source, TSource value, IEqualityComparer<TSource> comparer)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            var array = source.Reverse().ToArray();

            var i = array.Length - 1;
            foreach (var s in array)
            {
                var match = comparer.Equals(s, value);
                if (match)
                    return i;
                i--;
            }

            return -1;
        }

        /// <summary>
        /// Holds items in a queue and releases the oldest only when more than count are held, so
        /// the last count items are never yielded. For a,b,c,d with count 2, a is released when c
        /// arrives and b when d arrives. A count of zero passes every item straight through.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> SkipLast<TSource>(this IEnumerable<TSource> source, int count)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (count < 0)
                throw new ArgumentOutOfRangeException("source");

            var queue = new Queue<TSource>();

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                {
                    queue.Enqueue(s.Current);

                    if (queue.Count > count)
                        yield return queue.Dequeue();
                }
        }

        /// <summary>
        /// Reads the whole source before yielding anything, keeping a sliding window of the latest
        /// count items. For a,b,c,d with count 2 the queue ends as c,d. A count of zero breaks out
        /// at once and yields nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> TakeLast<TSource>(this IEnumerable<TSource> source, int count)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (count < 0)
                throw new ArgumentOutOfRangeException("source");

            var queue = new Queue<TSource>(count);

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                {
                    if (count == 0)
                        break;

                    if (queue.Count >= count)
                        queue.Dequeue();

                    queue.Enqueue(s.Current);
                }

            while (queue.Count > 0)
                yield return queue.Dequeue();
        }

        /// <summary>
        /// Yields the values array in the given order first, then the source.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> StartWith<TSource>(this IEnumerable<TSource> source, params TSource[] values)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            foreach (var o in values)
                yield return o;

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                    yield return s.Current;
        }

        /// <summary>
        /// Mirrors StartWith, yielding the source first and then the values.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> EndWith<TSource>(this IEnumerable<TSource> source, params TSource[] values)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            using (var s = source.GetEnumerator())
                while (s.MoveNext())
                    yield return s.Current;

            foreach (var o in values)
                yield return o;
        }

        /// <summary>
        /// Wraps the delegates in a comparer and hands it to Enumerable.Distinct. If getHashCode is
        /// omitted, every item hashes to the same value, so equals alone decides.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> Distinct<TSource>(this IEnumerable<TSource> source, Func<TSource, TSource, bool> equals, Func<TSource, int> getHashCode = null)
        {
            return source.Distinct(EqualityComparerHelper<TSource>.CreateComparer(equals, getHashCode));
        }

        /// <summary>
        /// Keeps the first item for each distinct key chosen by keySelector, with keys compared by
        /// the given comparer or the default key comparer.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<TSource> Distinct<TSource, TKey>(this IEnumerable<TSource> source, Func<TSource, TKey> keySelector, IEqualityComparer<TKey> comparer = null)
        {
            return source.Distinct(EqualityComparerHelper<TSource>.CreateComparer<TKey>(keySelector, comparer));
        }
    }
}
