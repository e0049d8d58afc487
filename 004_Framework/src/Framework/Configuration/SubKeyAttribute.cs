/*
 * Marks a field or property with a registry subkey path, an optional value name, a default value
 * and a RegistryValueKind. Each constructor sets all four properties and fills any value it is not
 * given with a fixed fallback. The setters stay public, so code holding the attribute instance can
 * still change these values.
 */
#region Using
using Microsoft.Win32;
using System;
using System.Diagnostics;
#endregion

namespace Framework.Configuration
{
    /// <summary>
    /// マッピングするレジストリのサブキーを指定します。
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class SubKeyAttribute : Attribute
    {
        #region Field
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _path;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _name;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object _defaultValue;


        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RegistryValueKind _valueKind;
        #endregion

        #region Constructor
        /// <summary>
        /// The full form stores every argument exactly as given, including the caller's value kind.
        /// </summary>
        public SubKeyAttribute(string path, string name, object defaultValue, RegistryValueKind valueKind)
        {
            this.Path = path;
            this.Name = name;
            this.DefaultValue = defaultValue;
            this.ValueKind = valueKind;
        }


        /// <summary>
        /// The kind is not supplied here, so it is stored as RegistryValueKind.Unknown.
        /// </summary>
        public SubKeyAttribute(string path, string name, object defaultValue)
        {
            this.Path = path;
            this.Name = name;
            this.DefaultValue = defaultValue;
            this.ValueKind = RegistryValueKind.Unknown;
        }


        /// <summary>
        /// The default value becomes an empty string rather than null, and the kind is stored as
        /// Unknown.
        /// </summary>
        public SubKeyAttribute(string path, string name)
        {
            this.Path = path;
            this.Name = name;
            this.DefaultValue = "";
            this.ValueKind = RegistryValueKind.Unknown;
        }

        /// <summary>
        /// When only the path is given, Name is null, unlike in the other overloads. DefaultValue
        /// and ValueKind get the same fallbacks as in the two-argument form.
        /// </summary>
        public SubKeyAttribute(string path)
        {
            this.Path = path;
            this.Name = null;

            this.DefaultValue = "";
            this.ValueKind = RegistryValueKind.Unknown;
        }
        #endregion
        #region Property
        public string Path
        {
            get { return _path; }
            set { _path = value; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public object DefaultValue
        {
            get { return _defaultValue; }
            set { _defaultValue = value; }
        }

        public RegistryValueKind ValueKind
        {
            get { return _valueKind; }
            set { _valueKind = value; }
        }
        #endregion
    }
}
