/*
 * Keeps one constructor invoker per ConstructorInfo, building missing entries through the shared
 * factory on first request.
 */
using System.Reflection;

namespace Framework.FastReflection
{
    public class ConstructorInvokerCache
      : FastReflectionCache<ConstructorInfo, IConstructorInvoker>
    {
        protected override IConstructorInvoker Create(ConstructorInfo key)
        {
            return FastReflectionFactories.ConstructorInvokerFactory.Create(key);
        }
    }
}
