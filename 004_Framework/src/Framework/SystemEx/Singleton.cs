/*
 * Lazily holds one shared object per reference type T, built through ObjectExt.CreateInstance with
 * optional arguments. A ReaderWriterLockSlim guards the volatile field: reads take the read lock,
 * and creation and release take the write lock. GetInstance reads first and enters Initialize only
 * on null. Initialize checks again under the write lock, so concurrent first callers end up
 * sharing one object. Release clears the field and disposes the old object, and the next access
 * builds a fresh one.
 */
using System;
using Framework.Extension;

namespace Framework.SystemEx
{
    public static class Singleton<T>
        where T : class
    {
        private static readonly System.Threading.ReaderWriterLockSlim instanceLock;
        #region フィールド
        private static volatile T instance;
        #endregion
        #region プロパティ
        public static T Instance
        {
            get
            {
                // Instance always passes no arguments to creation.
                return GetInstance();
            }
        }
        #region HasInstance
        public static bool HasInstance
        {
            get
            {
                // Checks for an object without creating one.
                return Singleton<T>.InstanceOf() != null;
            }
        }
        #endregion
        #endregion
        #region メソッド
        /// <summary>
        /// Arguments are used only by the call that actually creates the object; once one exists,
        /// later arguments are ignored.
        /// </summary>
        public static T GetInstance(params object[] parameters)
        {
            T instance = Singleton<T>.InstanceOf();
            T result = instance;
            if (instance == null)
            {
                result = Initialize(parameters);
            }
            return result;
        }
        #region Release
        public static void Release()
        {
            IDisposable disposable;
            Singleton<T>.instanceLock.EnterWriteLock();
            // The object is captured under the write lock, so the one disposed is exactly the one
            // removed.
            disposable = Singleton<T>.instance as IDisposable;
            try
            {
                Singleton<T>.instance = default(T);
            }
            finally
            {
                Singleton<T>.instanceLock.ExitWriteLock();
            }

            // Dispose runs after the lock is released, so disposal code that touches Singleton<T>
            // again does not re-enter the lock, which by default allows no recursion.
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }
        #endregion
        #region InstanceOf
        private static T InstanceOf()
        {
            Singleton<T>.instanceLock.EnterReadLock();
            T result;
            try
            {
                result = Singleton<T>.instance;
            }
            finally
            {
                Singleton<T>.instanceLock.ExitReadLock();
            }
            return result;
        }
        #endregion
        #region Initialize
        private static T Initialize(params object[] parameters)
        {
            Singleton<T>.instanceLock.EnterWriteLock();
            try
            {
                // A thread that waited for the write lock may find the object already built and
                // keeps it.
                if (Singleton<T>.instance == null)
                {
                    Singleton<T>.instance = ObjectExt.CreateInstance(typeof(T), parameters) as T;
                }
            }
            finally
            {
                Singleton<T>.instanceLock.ExitWriteLock();
            }
            // If creation throws, the error reaches the caller; if it yields a non-T, null is
            // returned. Either way the field stays null and the next call retries.
            return InstanceOf();
        }
        #endregion
        #endregion

        static Singleton()
        {
            // Each closed type Singleton<T> has its own static lock and field, so different T
            // never contend.
            Singleton<T>.instanceLock = new System.Threading.ReaderWriterLockSlim();
        }
    }
}
