/*
 * Builds a value, such as an invoker, from its key through Create.
 */
namespace Framework.FastReflection
{
    public interface IFastReflectionFactory<TKey, TValue>
    {
        TValue Create(TKey key);
    }
}
