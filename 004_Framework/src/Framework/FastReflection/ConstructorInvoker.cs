/*
 * Wraps a constructor in a delegate compiled from an expression tree, so creating an instance does
 * not use reflective invocation. The delegate is built once, in the constructor, and every Invoke
 * call reuses it.
 */
using System.Linq.Expressions;
using System.Reflection;

namespace Framework.FastReflection
{
    public class ConstructorInvoker : IConstructorInvoker
    {
        public ConstructorInfo ConstructorInfo { get; private set; }

        private readonly System.Func<object[], object> _constructor;

        public ConstructorInvoker(ConstructorInfo constructorInfo)
        {
            ConstructorInfo = constructorInfo;
            _constructor = Create(constructorInfo);
        }

        /// <summary>
        /// Builds param =&gt; (object)new T((P0)param[0], (P1)param[1], ...), casting each array
        /// element to the declared parameter type. For a constructor taking (int, string), param[0]
        /// is unboxed to int and param[1] is cast to string.
        /// </summary>
        private System.Func<object[], object> Create(ConstructorInfo constructorInfo)
        {
            var param = Expression.Parameter(typeof(object[]), "param");
            var newExp = new System.Collections.Generic.List<System.Linq.Expressions.Expression>();
            var parameterInfos = constructorInfo.GetParameters();
            for (var i = 0; i < parameterInfos.Length; i++)
            {
                // A wrong element type fails here when the delegate is called. An array shorter
                // than the parameter list throws on indexing.
                var unaryExpression = Expression.Convert(Expression.ArrayIndex(param, Expression.Constant(i)), parameterInfos[i].ParameterType);
                newExp.Add(unaryExpression);
            }

            // Boxing the new instance to object lets value-type constructors fit the same delegate
            // type.
            return Expression.Lambda<System.Func<object[], object>>(
              Expression.Convert(Expression.New(constructorInfo, newExp), typeof(object)), param).Compile();
        }

        public object Invoke(params object[] parameters)
        {
            return _constructor(parameters);
        }

        object IConstructorInvoker.Invoke(params object[] parameters)
        {
            return Invoke(parameters);
        }
    }
}
