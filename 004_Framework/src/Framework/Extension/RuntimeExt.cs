/*
 * Wraps reflection behind extension methods. The first group forwards straight to ConstructorInfo,
 * MethodInfo, FieldInfo and PropertyInfo members with optional instance and params arguments. The
 * second group takes a member name as a string, looks it up on the target's type or a given type
 * with both public and non-public binding, and reads fields and properties through FastGetValue.
 * Every name-based helper catches any exception, logs it with Log.W and returns null, so a null
 * result can mean failure as well as a null value.
 */
namespace Framework.Extension
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using Framework.FastReflection;
    using Framework.Utility;

    public static class RuntimeExt
    {
        /// <summary>
        /// Inside these wrappers the call binds to the instance member rather than recursing,
        /// because C# prefers instance methods over extension methods; for the same reason, callers
        /// reach a wrapper only through a static call or an argument list the instance member does
        /// not accept.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object Invoke(this ConstructorInfo info, params object[] parameters)
        {
            return info.Invoke(parameters);
        }
        /// <summary>
        /// The instance MethodInfo.Invoke needs two arguments, so method.Invoke() with none binds
        /// here and passes a null instance and an empty argument array.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object Invoke(this MethodInfo info, object instance = null, params object[] parameters)
        {
            return info.Invoke(instance, parameters);
        }
        /// <summary>
        /// fieldInfo.GetValue() with no argument lands here and reads with a null instance, which
        /// suits static fields.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object GetValue(this FieldInfo info, object instance = null)
        {
            return info.GetValue(instance);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetValue(this FieldInfo info, object instance, object value)
        {
            info.SetValue(instance, value);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object GetValue(this PropertyInfo info, object instance = null, params object[] index)
        {
            return info.GetValue(instance, index);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetValue(this PropertyInfo info, object instance, object value, params object[] index)
        {
            info.SetValue(instance, value, index);
        }
        /// <summary>
        /// InvokeMember selects among overloads by the runtime types of args; an exception thrown
        /// inside the called method arrives wrapped in TargetInvocationException, and a null target
        /// fails at GetType, both ending in the catch.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeMethod(this string methodName, object target, params object[] args)
        {
            try
            {
                return target.GetType().InvokeMember(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.InvokeMethod | BindingFlags.Instance, null, target, args);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeStaticMethod(this string methodName, Type targetType, params object[] args)
        {
            try
            {
                return targetType.InvokeMember(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.InvokeMethod | BindingFlags.Static, null, null, args);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeGetField(this string methodName, object target, params object[] args)
        {
            try
            {
                // Non-public lookup on the runtime type does not return private fields declared on
                // base classes.
                return target.GetType().GetField(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).FastGetValue(target);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeStaticGetField(this string methodName, Type targetType, params object[] args)
        {
            try
            {
                // Without FlattenHierarchy, only static fields declared on targetType itself are
                // found, not those inherited from base types.
                return targetType.GetField(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static).FastGetValue(null);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeGetProperty(this string methodName, object target, params object[] args)
        {
            try
            {
                return target.GetType().GetProperty(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).FastGetValue(target);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeStaticGetProperty(this string methodName, Type targetType, params object[] args)
        {
            try
            {
                // The same lookup rule applies here: static properties inherited from base types
                // are not found by this flag set.
                return targetType.GetProperty(methodName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static).FastGetValue(null);
            }
            catch(Exception e)
            {
                Log.W(e);
                return null;
            }
        }
    }
}
