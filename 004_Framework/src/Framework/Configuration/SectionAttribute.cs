/*
 * Marks a field or property with one section name, which the constructor sets once and a get-only
 * property exposes.
 */
#region Using
using System;
#endregion

namespace Framework.Configuration
{

    /// <summary>
    /// マッピングするセクションの名前を指定します。
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class SectionAttribute : Attribute
    {
      
        public SectionAttribute(string section)
        {
            this.Section = section;
        }

        public string Section { get;  }

    }
}
