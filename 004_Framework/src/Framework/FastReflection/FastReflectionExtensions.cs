/*
 * Extension methods that build objects and read or write properties and fields through reflection
 * members. Constructor calls go through one static ConstructorInvokerCache, which is asked for an
 * invoker on every FastInvoke call. Property and field access call the reflection API directly, so
 * a null instance reaches a static member.
 */
using System.Reflection;

namespace Framework.FastReflection
{
    /// <summary>
    /// Member access for callers; a null instance reaches a static member.
    /// </summary>
    public static class FastReflectionExtensions
    {
        /// <summary>
        /// Shared by every FastInvoke caller for the life of the process; its Get runs on each
        /// call.
        /// </summary>
        private static readonly ConstructorInvokerCache ConstructorInvokers = new ConstructorInvokerCache();

        public static object FastInvoke(this ConstructorInfo constructorInfo, params object[] parameters)
        {
            return ConstructorInvokers.Get(constructorInfo).Invoke(parameters);
        }

        public static object FastGetValue(this PropertyInfo propertyInfo, object instance)
        {
            // The null index argument reads the property as a plain, non-indexed property.
            return propertyInfo.GetValue(instance, null);
        }

        public static void FastSetValue(this PropertyInfo propertyInfo, object instance, object value)
        {
            propertyInfo.SetValue(instance, value, null);
        }

        public static object FastGetValue(this FieldInfo fieldInfo, object instance)
        {
            return fieldInfo.GetValue(instance);
        }

        public static void FastSetValue(this FieldInfo fieldInfo, object instance, object value)
        {
            fieldInfo.SetValue(instance, value);
        }
    }
}
