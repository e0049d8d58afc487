/*
 * Pulls the property named by a lambda such as x => x.Name. ExtractProperty returns its
 * PropertyInfo, and ExtractPropertyName also requires that the property has a getter.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace Framework.Extension {
    public static class ExpressionExt {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ExtractPropertyName<TDelegate>(this Expression<TDelegate> propertyExpression) {
            var property = ExtractProperty(propertyExpression);
            if (property == null) { throw new ArgumentException("Member info is null.", "propertyExpression"); }
            // Passing true to GetGetMethod includes non-public getters, so only a property with no
            // getter at all is rejected.
            if (property.GetGetMethod(true) == null) { throw new ArgumentException("Property does not have a getter.", "propertyExpression"); }
            return property.Name;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static PropertyInfo ExtractProperty<TDelegate>(this Expression<TDelegate> propertyExpression) {
            if (propertyExpression == null) { throw new ArgumentNullException("propertyExpression"); }
            // The body must be a plain member access. A lambda that returns a value-type property
            // as object has its body wrapped in a conversion node, so it is rejected here.
            var memberExpression = propertyExpression.Body as MemberExpression;
            if (memberExpression == null) { throw new ArgumentException("Expression is not valid.", "propertyExpression"); }
            // Fields also produce a MemberExpression, but they fail this cast and are rejected.
            var propertyInfo = memberExpression.Member as PropertyInfo;
            if (propertyInfo == null) { throw new ArgumentException("Member info is null.", "propertyExpression"); }
            return propertyInfo;
        }
    }
}
