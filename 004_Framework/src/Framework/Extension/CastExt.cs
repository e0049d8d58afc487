namespace Framework.Extension
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Collections.Generic;
    using System.Linq;
    
    /// <summary>
    /// أدوات جانبية لتحويل الأنواع[1]
    /// </summary>
    public static class CastExt
    {
        /// <summary>
        /// تحويل الكائن الى نوع أخر
        /// </summary>
        /// <param name="obj">الكائن المراد تحويله</param>
        /// <param name="sample">نوع الهدف</param>
        /// <returns>الكائن بنوع جديد</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T CastTo<T>(this Object obj, T sample)
        {
            // sample is only read for its type, so T can be inferred. Values that are not
            // IConvertible, including null, fall to a plain cast, which throws
            // InvalidCastException on a type mismatch.
            return (obj is IConvertible) ?
                ((IConvertible)obj).ConvertTo<T>() :
                (T)obj;
        }
        
        /// <summary>
        /// يحول عناصر قائمة الى نوع محدد
        /// </summary>
        /// <param name="obj">قائمة</param>
        /// <returns>قائمة بنوع جديد</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static IEnumerable<T> CastEachTo<T>(this System.Collections.IEnumerable obj, T sample)
        {
            // The cast is deferred, so a bad item throws only when the result is enumerated.
            return obj.Cast<T>();
        }
        
        /// <summary>
        /// تحويل النص الى برقم مخصص
        /// </summary>
        /// <typeparam name="T">الرقم الخاص</typeparam>
        /// <param name="obj">النص</param>
        /// <returns>الرقم المطلوب</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T ToEnum<T>(this String obj)
        {
            // Matching is case-sensitive, and null, empty or unknown names throw.
            return (T)Enum.Parse(typeof(T), obj);
        }
        
        /// <summary>
        /// تحويل النص الى رقم خاص
        /// </summary>
        /// <typeparam name="T">الرقم المخصص</typeparam>
        /// <param name="obj">النص</param>
        /// <param name="defaultValue">القيمة في حال الفشل في التحويل</param>
        /// <returns>الرقم النهائي</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T ToEnum<T>(this String obj, T defaultValue)
        {
            return (new Func<T>(() =>
            {
                // Any failure, including null input, returns defaultValue instead.
                try
                {
                    return obj.ToEnum<T>();
                }
                catch
                {
                    return defaultValue;
                }
            }))();
        }
        
        /// <summary>
        /// تحويل القيمة الى النوع المحدد
        /// </summary>
        /// <typeparam name="T">النوع المراد تحويل القيمة اليه</typeparam>
        /// <param name="convertibleValue">القيمة الأساسية</param>
        /// <returns>النتيجة النهائية</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [CLSCompliant(false)]
        public static T ConvertTo<T>(this IConvertible convertibleValue)
        {
            // Null input gives default(T), which is null for Nullable targets.
            if (convertibleValue == null)
                return default(T);
            
            if (!typeof(T).IsGenericType)
            {
                return (T)ChangeType(convertibleValue, typeof(T));
            } else
            {
                // ChangeType cannot target Nullable<>, so convert to its underlying type. For
                // example, "5" becomes a boxed int 5, which unboxes into int? as 5.
                if (typeof(T).GetGenericTypeDefinition() == typeof(Nullable<>))
                {
                    return (T)ChangeType(convertibleValue, Nullable.GetUnderlyingType(typeof(T)));
                } else
                {
                    // Any other generic type, such as List<int>, is rejected.
                    throw new InvalidCastException(String.Format("Could not convert from {0} to {1}.", convertibleValue.GetType().FullName, typeof(T).FullName));
                }
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static object ChangeType(IConvertible convertibleValue, Type type)
        {
            // Convert.ChangeType cannot make an enum, so a string is parsed as a name or a number
            // and an integral value is taken as the enum's value.
            if (!type.IsEnum)
                return Convert.ChangeType(convertibleValue, type);
            return convertibleValue is String ? Enum.Parse(type, (String)convertibleValue) : Enum.ToObject(type, convertibleValue);
        }
    }
}
