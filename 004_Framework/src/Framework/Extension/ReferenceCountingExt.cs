/*
 * Keeps one shared instance per key and argument array, counting how many holders it has.
 * AcquireMapping hands out the stored instance and raises its count, or creates one with
 * ObjectExt.CreateInstance using the same arguments and stores it with count 1. ReleaseMapping
 * lowers the count and, on the last release, removes the entry and disposes the instance if it is
 * IDisposable. Both methods are Synchronized, which locks on the ReferenceCountingExt type, so an
 * acquire and a release never run at the same time.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Framework.Extension
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using Framework;

    public static class ReferenceCountingExt
    {
        /// <summary>
        /// Compares (key, arguments) dictionary keys: the key with the supplied comparer, the
        /// arguments element by element, so two separate new object[] { 1 } arrays name the same
        /// entry.
        /// </summary>
        private class ReferenceKeyComparer<T> : IEqualityComparer<Tuple<T, Array>>
        {
            private readonly IEqualityComparer<T> keyComparer;
            [MethodImpl(MethodImplOptions.NoInlining)]
            public ReferenceKeyComparer(IEqualityComparer<T> keyParameters)
            {
                this.keyComparer = keyParameters ?? EqualityComparer<T>.Default;

            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            public bool Equals(Tuple<T, Array> a, Tuple<T, Array> b)
            {
                // Two null tuples are equal and a null against a non-null is not; otherwise key
                // and arguments must both match, and two null argument arrays count as equal.
                return null == a || null == b
                    ? null == a && null == b
                    : this.keyComparer.Equals(a.Item1, b.Item1) && StructuralComparisons.StructuralEqualityComparer.Equals((object)a.Item2, (object)b.Item2);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            public int GetHashCode(Tuple<T, Array> a)
            {
                return ReferenceKeyComparer<T>.CombineHashCodes(this.keyComparer.GetHashCode(a.Item1), StructuralComparisons.StructuralEqualityComparer.GetHashCode((object)a.Item2));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            private static int CombineHashCodes(int a, int b)
            {
                // Multiplies a by 33 through a shift and an add, then XORs in b; for example a =
                // 2, b = 1 gives 66 ^ 1 = 67.
                return ((a << 5) + a) ^ b;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
        public static TValue AcquireMapping<TKey, TValue>(this TKey key, IEqualityComparer<TKey> keyParameters = null, object[] valueParameters = null) where TValue : class
        {
            TValue value = default(TValue);

            if (key != null)
            {
                // Any exception in lookup, creation, counting or disposal is swallowed, and the
                // method returns whatever value held when it was thrown.
                try
                {
                    var mappings = Framework.SystemEx.Singleton<ConcurrentDictionary<Tuple<TKey, Array>, Tuple<TValue, long>>>.GetInstance(new object[] { new ReferenceCountingExt.ReferenceKeyComparer<TKey>(keyParameters) });
                    var mappingKey = new Tuple<TKey, Array>(key, (Array)valueParameters);
                    Tuple<TValue, long> mapping;

                    // A live instance with a positive count is reused; the increment is checked,
                    // so at long.MaxValue it throws after value is set, and the instance comes
                    // back with its count unchanged.
                    if (mappings.TryGetValue(mappingKey, out mapping) && mapping != null)
                    {
                        if (mapping.Item1 != null && mapping.Item2 > 0L)
                        {
                            value = mapping.Item1;
                            mappings[mappingKey] = new Tuple<TValue, long>(value, checked(mapping.Item2 + 1));
                        }
                        else
                        {
                            // An entry with no instance or a count of zero or less is dropped and
                            // disposed, and this call returns null without creating a replacement;
                            // the next acquire finds no entry and creates one.
                            mappings.TryRemove(mappingKey, out mapping);

                            if (mapping.Item1 is IDisposable)
                            {
                                ((IDisposable)mapping.Item1).Dispose();
                            }
                        }
                    }
                    else
                    {
                        // If creation yields null or an object that is not a TValue, nothing is
                        // stored and null is returned.
                        value = ObjectExt.CreateInstance(typeof(TValue), valueParameters) as TValue;

                        if (value != null)
                        {
                            mappings[mappingKey] = new Tuple<TValue, long>(value, 1L);
                        }
                    }
                }
                catch
                {
                }
            }
            return value;
        }
        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
        public static TValue ReleaseMapping<TKey, TValue>(this TKey key, IEqualityComparer<TKey> keyParameters = null, object[] valueParameters = null) where TValue : class
        {
            TValue value = default(TValue);

            if (key != null)
            {
                try
                {
                    var mappings = Framework.SystemEx.Singleton<ConcurrentDictionary<Tuple<TKey, Array>, Tuple<TValue, long>>>.GetInstance(new object[] { new ReferenceCountingExt.ReferenceKeyComparer<TKey>(keyParameters) });
                    var mappingKey = new Tuple<TKey, Array>(key, (Array)valueParameters);
                    Tuple<TValue, long> mapping;

                    if (mappings.TryGetValue(mappingKey, out mapping) && mapping != null)
                    {
                        // Above 1 the count drops by one and the shared instance is returned; at 1
                        // or below, or with no instance, the entry is removed, disposed if
                        // IDisposable, and null is returned. Releasing a key with no entry also
                        // returns null.
                        if (mapping.Item1 != null && mapping.Item2 > 1L)
                        {
                            value = mapping.Item1;
                            mappings[mappingKey] = new Tuple<TValue, long>(value, checked(mapping.Item2 - 1));
                        }
                        else
                        {
                            mappings.TryRemove(mappingKey, out mapping);

                            if (mapping.Item1 is IDisposable)
                            {
                                ((IDisposable)mapping.Item1).Dispose();
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return value;
        }
    }
}
