/*
 * Maps a key to a value through Get; implementations decide how values are kept.
 */
namespace Framework.FastReflection
{
    public interface IFastReflectionCache<TKey, TValue>
    {
        TValue Get(TKey key);
    }
}
