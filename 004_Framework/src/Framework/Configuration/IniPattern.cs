/*
 * Maps an ini file onto the public instance fields and properties of a configuration type, and
 * writes them back, for the ini style of IConfigurationPattern. Each member is addressed by a
 * section and a key, which GetSectionKey finds. The section comes from a SectionAttribute, or else
 * the caller's parameter string. The key comes from a KeyAttribute, or else the member's name.
 * LoadFromFile builds a new instance, reads each key through GetPrivateProfileString and converts
 * the text with PatternMember.Convert. SaveToFile writes each member's value as text through
 * WritePrivateProfileString, and members rejected by PatternMember.Ignore are skipped in both
 * directions.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Framework.FastReflection;
using Framework.NativeMethod;

namespace Framework.Configuration
{
    /// <summary>
    /// ini文件解析配置器
    /// </summary>
    /// <example>
    /// IConfigurationPattern iniConfigurationPattern = new IniPattern();
    /// </example>
    public class IniPattern : IConfigurationPattern
    {
        /// <summary>
        /// 取得ini配置样式
        /// </summary>
        public Pattern Pattern
        {
            get { return Pattern.Ini; }
        }

        /// <summary>
        /// 默认构造方法
        /// </summary>
        public IniPattern()
        {
        }

        /// <summary>
        /// 获取Section和Key特性
        /// </summary>
        /// <param name="member">成员</param>
        /// <param name="section">Section特性</param>
        /// <param name="key">Key特性</param>
        private void GetSectionKey(MemberInfo member, out SectionAttribute section, out KeyAttribute key)
        {
            // Both outputs start null, so a member with no attributes gets neither a section nor a
            // key override.
            section = null;
            key = null;
            object[] attributeList = member.GetCustomAttributes(false);
            if (attributeList == null || attributeList.Length == 0)
            {
                return;
            }

            // If several attributes of the same kind are present, the last one in the returned
            // array wins.
            foreach (var attribute in attributeList)
            {
                if (attribute is SectionAttribute)
                {
                    section = (SectionAttribute)attribute;
                }
                else if (attribute is KeyAttribute)
                {
                    key = (KeyAttribute)attribute;
                }
            }
        }

        /// <summary>
        /// 读物配置
        /// </summary>
        /// <param name="fileName">配置文件名</param>
        /// <param name="parameter">默认Section名</param>
        /// <param name="type">配置对象类型</param>
        /// <returns>配置对象，文件不存在时为null</returns>
        public object LoadFromFile(string fileName, object parameter, Type type)
        {
            // A missing file yields null, not an object filled with defaults.
            bool isFile = File.Exists(fileName);
            if (!isFile)
            {
                return null;
            }
            // The type needs a public parameterless constructor, since Activator.CreateInstance is
            // called with no arguments.
            object obj = Activator.CreateInstance(type);
            MemberInfo[] members = type.GetMembers(BindingFlags.Instance | BindingFlags.Public);
            foreach (var member in members)
            {
                bool ignored = PatternMember.Ignore(member);
                if (!ignored)//不是忽略配置成员
                {
                    string defaultValue = string.Empty;
                    // The read buffer size in characters when no KeyAttribute supplies one; the
                    // Win32 call truncates text that does not fit.
                    int size = 260;
                    // The parameter is cast to string here, so a non-string parameter throws
                    // InvalidCastException.
                    string section = (string)parameter;
                    string key = member.Name;
                    SectionAttribute sectionAttr;
                    KeyAttribute attr;
                    GetSectionKey(member, out sectionAttr, out attr);
                    if (sectionAttr != null)
                    {
                        section = sectionAttr.Section;
                    }
                    if (attr != null)
                    {
                        defaultValue = attr.Default;
                        size = attr.Size;
                        key = attr.Key;
                    }
                    StringBuilder value = new StringBuilder(size);

                    // GetPrivateProfileString returns the number of characters copied, so zero
                    // means an empty result and the member keeps its constructed value.
                    if (NativeMethods.GetPrivateProfileString(section, key, defaultValue, value, size, fileName) == 0) continue;
                    // Text equal to the default is not converted, e.g. with KeyAttribute("Port",
                    // 80) and no Port entry the call returns "80" and the member is left as
                    // constructed.
                    if (value.ToString().Equals(defaultValue)) continue;

                    MemberTypes memberType = member.MemberType;
                    object thisValue;
                    if (memberType == MemberTypes.Field)
                    {
                        FieldInfo targetField = (FieldInfo)member;
                        // readonly and const fields cannot be assigned, so they are skipped.
                        if (targetField.IsInitOnly || targetField.IsLiteral) continue;
                        try
                        {
                            // If the file text fails to convert, the default text is tried next;
                            // if that also fails, the member is left unset.
                            thisValue = PatternMember.Convert(value.ToString(), targetField.FieldType);
                        }
                        catch
                        {
                            try
                            {
                                thisValue = PatternMember.Convert(defaultValue, targetField.FieldType);
                            }
                            catch
                            {
                                continue;
                            }
                        }
                        targetField.FastSetValue(obj, thisValue);
                    }
                    else if (memberType == MemberTypes.Property)
                    {
                        PropertyInfo propertyInfo = (PropertyInfo)member;
                        // A property without a setter cannot receive the value, so it is skipped.
                        if (!propertyInfo.CanWrite) continue;
                        try
                        {
                            thisValue = PatternMember.Convert(value.ToString(), propertyInfo.PropertyType);
                        }
                        catch
                        {
                            try
                            {
                                thisValue = PatternMember.Convert(defaultValue, propertyInfo.PropertyType);
                            }
                            catch
                            {
                                continue;
                            }
                        }
                        propertyInfo.FastSetValue(obj, thisValue);
                    }
                }
            }//endfor

            return obj;
        }

        /// <summary>
        /// 保存对象到配置文件
        /// </summary>
        /// <param name="fileName">配置文件名</param>
        /// <param name="parameter">默认Section名</param>
        /// <param name="obj">目标对象</param>
        public void SaveToFile(string fileName, object parameter, object obj)
        {
            // Members are found from the runtime type of obj, so members of a derived type are
            // written too.
            MemberInfo[] members = obj.GetType().GetMembers(BindingFlags.Instance | BindingFlags.Public);
            foreach (var member in members)
            {
                bool ignored = PatternMember.Ignore(member);
                //不是忽略配置成员
                if (!ignored)
                {
                    object[] attributeList = member.GetCustomAttributes(false);
                    // Members marked ConfigurationReadOnlyAttribute are never written, so the file
                    // keeps whatever value it already has for them.
                    bool hasReadOnly = attributeList.Any(o => o is ConfigurationReadOnlyAttribute);
                    if (!hasReadOnly)
                    {
                        SectionAttribute section;
                        KeyAttribute attr;
                        GetSectionKey(member, out section, out attr);
                        string sectionName = (string)parameter;
                        if (section != null)
                        {
                            sectionName = section.Section;
                        }
                        string key = member.Name;
                        if (attr != null)
                        {
                            key = attr.Key;
                        }

                        // Starts as an empty string, so a property without a getter is written as
                        // an empty value.
                        object value = string.Empty;
                        bool hasObsolete = attributeList.Any(o => o is ConfigurationObsoleteAttribute);
                        if (hasObsolete)
                        {
                            // Passing null as the value removes the key from its section, so
                            // obsolete members are deleted from the file rather than saved.
                            NativeMethods.WritePrivateProfileString(sectionName, key, null, fileName);
                        }
                        else
                        {
                            if (member.MemberType == MemberTypes.Field)
                            {
                                FieldInfo targetField = (FieldInfo)member;
                                value = targetField.FastGetValue(obj);
                            }
                            else if (member.MemberType == MemberTypes.Property)
                            {
                                PropertyInfo propertyInfo = (PropertyInfo)member;
                                if (propertyInfo.CanRead)
                                {
                                    value = propertyInfo.FastGetValue(obj);
                                }
                            }
                            // Convert.ToString turns a null member value into an empty string
                            // before it is written.
                            NativeMethods.WritePrivateProfileString(sectionName, key, Convert.ToString(value), fileName);
                        }
                    }
                }
            }//endfor
        }
    }
}
