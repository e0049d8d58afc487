using System;
using Framework.Extension;

namespace Framework.SystemEx
{
    /// <summary>
    /// One lazily created instance per closed type T, each with its own lock.
    /// </summary>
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
                T instance = GetInstance();
                return instance;
            }
        }
        #region HasInstance
        public static bool HasInstance
        {
            get
            {
                var result = Singleton<T>.InstanceOf() != null;
                return result;
            }
        }
        #endregion
        #endregion
        #region メソッド
        /// <summary>
        /// Parameters are used only when no instance exists yet; otherwise they are ignored.
        /// </summary>
        public static T GetInstance(params object[] parameters)
        {
            T instance = Singleton<T>.InstanceOf();
            T result = instance;
            var isReleased = instance == null;
            if (isReleased)
            {
                // Checked without a lock; Initialize rechecks under the write lock so only the
                // first caller creates.
                result = Initialize(parameters);
            }
            return result;
        }
        #region Release
        public static void Release()
        {
            IDisposable disposable;
            bool isReleased;
            Singleton<T>.instanceLock.EnterWriteLock();
            disposable = Singleton<T>.instance as IDisposable;
            try
            {
                T value = default(T);
                Singleton<T>.instance = value;
            }
            finally
            {
                Singleton<T>.instanceLock.ExitWriteLock();
            }

            // Dispose runs after the lock is released, since the non-recursive lock would throw if
            // Dispose used Singleton<T>.
            isReleased = disposable != null;
            if (isReleased)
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
            bool isValid;
            try
            {
                isValid = Singleton<T>.instance == null;
                if (isValid)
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
            T result = InstanceOf();
            return result;
        }
        #endregion
        #endregion

        static Singleton()
        {
            Singleton<T>.instanceLock = new System.Threading.ReaderWriterLockSlim();
        }
    }
}
