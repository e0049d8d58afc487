using System.Collections;

namespace Framework.SystemEx
{
    /// <summary>
    /// A comparer told which property the list is sorted by.
    /// </summary>
    public interface IPropertyComparer : IComparer
    {
        string PropertyName { get; set; }
    }
}
