/*
 * Lazily maps a reflection key to a value produced by the subclass's Create, guarding the
 * dictionary with a reader-writer lock. Hits are served under the shared read lock, and misses
 * take the exclusive write lock.
 */
using System.Collections.Generic;
using System.Threading;

namespace Framework.FastReflection
{
    public abstract class FastReflectionCache<TKey, TValue>
      : IFastReflectionCache<TKey, TValue>
    {
        private readonly Dictionary<TKey, TValue> _cache
          = new Dictionary<TKey, TValue>();

        private readonly System.Threading.ReaderWriterLockSlim _lock
          = new ReaderWriterLockSlim();

        protected abstract TValue Create(TKey key);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public TValue Get(TKey key)
        {
            var value = default(TValue);

            _lock.EnterReadLock();
            try
            {
                // A hit returns here; the finally block still releases the read lock.
                if (_cache.TryGetValue(key, out value))
                    return value;
            }
            finally
            {
                _lock.ExitReadLock();
            }

            // The read lock must be released first, because ReaderWriterLockSlim by default does
            // not allow upgrading a read lock to a write lock.
            _lock.EnterWriteLock();
            try
            {
                // The key is checked again because another thread may have added it between the
                // two locks. Without this check, Create could run twice for the same key. Readers
                // block while Create runs.
                if (!_cache.TryGetValue(key, out value))
                {
                    value = Create(key);
                    _cache[key] = value;
                }
            }
            finally
            {
                _lock.ExitWriteLock();
            }

            return value;
        }
    }
}
