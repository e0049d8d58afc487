/*
 * Creates a new ConstructorInvoker on every call, with no caching of its own. The explicit
 * interface member forwards to the public Create.
 */
using System.Reflection;

namespace Framework.FastReflection
{
    public class ConstructorInvokerFactory
      : IFastReflectionFactory<ConstructorInfo, IConstructorInvoker>
    {
        public IConstructorInvoker Create(ConstructorInfo key)
        {
            return new ConstructorInvoker(key);
        }

        IConstructorInvoker IFastReflectionFactory<ConstructorInfo, IConstructorInvoker>.Create(ConstructorInfo key)
        {
            return Create(key);
        }
    }
}
