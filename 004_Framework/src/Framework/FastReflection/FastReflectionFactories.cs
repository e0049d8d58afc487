/*
 * Exposes one shared ConstructorInvokerFactory, created once when the class initializes.
 */
namespace Framework.FastReflection
{
    public static class FastReflectionFactories
    {
        public static ConstructorInvokerFactory ConstructorInvokerFactory { get; } = new ConstructorInvokerFactory();
    }
}
