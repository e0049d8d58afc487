/*
 * Declares a public class whose only member is an empty parameterless constructor.
 */
namespace Framework
{
    public class Bootstrapper
    {
        public Bootstrapper()
        {
        }
    }
}
