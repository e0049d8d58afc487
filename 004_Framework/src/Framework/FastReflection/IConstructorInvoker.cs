/*
 * Runs a constructor with the given arguments and returns the new object.
 */
namespace Framework.FastReflection
{
    public interface IConstructorInvoker
    {
        object Invoke(params object[] parameters);
    }
}
