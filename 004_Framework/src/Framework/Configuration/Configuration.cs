/*
 * Gives a settings class a storage strategy and load and save operations that report failures
 * through Error instead of throwing. Each constructor reads ConfigurationPatternAttribute from the
 * runtime type and picks a matching IConfigurationPattern implementation from the executing
 * assembly, falling back to Xml. Load has that strategy build a separate instance from storage,
 * marks it ReadOnly and copies its public fields and properties onto this object by name. Save
 * passes this object to the strategy unless ReadOnly is set. Dispose and the finalizer both call
 * Save, so a writable instance is written back when it is released.
 */
using System;
using System.IO;
using System.Reflection;
using Framework.FastReflection;
using System.Diagnostics.CodeAnalysis;

namespace Framework.Configuration
{
    public class Configuration : IDisposable
    {
        /// <summary>
        /// Chosen once in each constructor by GetPattern(); Load, Save and the Pattern property all
        /// go through this instance.
        /// </summary>
        private IConfigurationPattern pattern;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string fileName = default(string);

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private object parameter = default(object);

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool readOnly = default(bool);

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Exception error = default(Exception);

        [System.Xml.Serialization.XmlIgnore]
        [ConfigurationIgnore]
        public string FileName
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this.fileName;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            set
            {
                this.fileName = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        [ConfigurationIgnore]
        public object Parameter
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this.parameter;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            private set
            {
                this.parameter = value;
            }
        }

        [ConfigurationIgnore]
        [System.Xml.Serialization.XmlIgnore]
        public Pattern Pattern
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this.pattern.Pattern;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        [ConfigurationIgnore]
        public virtual bool ReadOnly
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this.readOnly;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            set
            {
                this.readOnly = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore]
        [ConfigurationIgnore]
        public Exception Error
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return this.error;
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            private set
            {
                this.error = value;
            }
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void LoadValues(object source)
        {
            MemberInfo[] members = source.GetType().GetMembers(BindingFlags.Public | BindingFlags.Instance);
            for (int i = 0; i < members.Length; i++)
            {
                MemberInfo member = members[i];
                if (PatternMember.Ignore(member))
                {
                    continue;
                }
                try
                {
                    MemberTypes memberType = member.MemberType;
                    if (memberType != MemberTypes.Field)
                    {
                        if (memberType == MemberTypes.Property)
                        {
                            // The target is looked up by name on the runtime type of this, so a
                            // source member with no public counterpart here is skipped.
                            PropertyInfo sProp = this.GetType().GetProperty(member.Name);
                            if (sProp != null && sProp.CanWrite && ((PropertyInfo)member).CanRead)
                            {
                                sProp.FastSetValue(this, ((PropertyInfo)member).FastGetValue(source));
                            }
                        }
                    }
                    else
                    {
                        FieldInfo sField = this.GetType().GetField(member.Name);
                        // readonly and const fields cannot be assigned, so they are left out.
                        if (sField != null && sField.IsInitOnly == false && sField.IsLiteral == false)
                        {
                            sField.FastSetValue(this, ((FieldInfo)member).FastGetValue(source));
                        }
                    }
                }
                catch (Exception e)
                {
                    this.Error = e;
                }
            }
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private IConfigurationPattern GetPattern(Pattern pattern, out Pattern realPattern)
        {
            IConfigurationPattern xmlPattern = null;
            Type[] types = Assembly.GetExecutingAssembly().GetTypes();
            for (int i = 0; i < types.Length; i++)
            {
                Type type = types[i];
                if (type.GetInterface(typeof(IConfigurationPattern).FullName) == null)
                {
                    continue;
                }
                IConfigurationPattern current = (IConfigurationPattern)Activator.CreateInstance(type);
                if (current.Pattern == pattern)
                {
                    realPattern = current.Pattern;
                    return current;
                }
                // Kept as the fallback; if several types report Xml, the last one seen wins.
                if (current.Pattern == Pattern.Xml)
                {
                    xmlPattern = current;
                }
            }
            realPattern = Pattern.Xml;
            return xmlPattern;
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void GetPattern()
        {
            Pattern requestedPattern = default(Pattern), realPattern = default(Pattern);
            object[] atts = GetType().GetCustomAttributes(typeof(ConfigurationPatternAttribute), false);
            if (atts != null)
            {
                ConfigurationPatternAttribute att = null;
                for (int i = 0; i < atts.Length; i++)
                {
                    object attribute = atts[i];
                    if (attribute is ConfigurationPatternAttribute)
                    {
                        att = (ConfigurationPatternAttribute)attribute;
                    }
                }
                if (att != null)
                {
                    requestedPattern = att.Pattern;
                    this.Parameter = att.Parameter;
                }
                else
                {
                    requestedPattern = Pattern.Xml;
                    this.Parameter = null;
                }
            }
            else
            {
                requestedPattern = Pattern.Xml;
                this.Parameter = null;
            }
            this.pattern = this.GetPattern(requestedPattern, out realPattern);
            // Example: an attribute requesting Registry with a parameter, when the assembly has no
            // Registry implementation, yields the Xml pattern with Parameter null.
            if (realPattern == Pattern.Xml)
            {
                this.Parameter = null;
            }
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Configuration()
        {
            this.ReadOnly = false;
            this.GetPattern();
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Configuration(string fileName)
        {
            // FileName is set before GetPattern() runs, although pattern selection does not read
            // it.
            this.ReadOnly = false;
            this.FileName = fileName;
            this.GetPattern();
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void Load()
        {
            this.Error = null;
            // For the file patterns, a missing file (or a null FileName) leaves every value
            // unchanged and Error null. The registry pattern reads no file.
            if (pattern.Pattern != Pattern.Registry && !File.Exists(FileName))
            {
                return;
            }
            try
            {
                // The strategy is given the runtime type so it can build a new object of that
                // type. A result that is not a Configuration is ignored without setting Error.
                // Values are copied onto this rather than replacing it, so existing references to
                // this instance see the loaded data.
                Configuration loaded = pattern.LoadFromFile(FileName, Parameter, GetType()) as Configuration;
                if (loaded != null)
                {
                    // Marking the temporary copy ReadOnly stops its Dispose or finalizer from
                    // saving it back over the storage it was just read from.
                    loaded.ReadOnly = true;
                    this.LoadValues(loaded);
                }
            }
            catch (Exception e)
            {
                Error = e;
            }
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void Save()
        {
            this.Error = null;

            // A read-only instance leaves storage untouched and Error null.
            if (this.ReadOnly)
            {
                return;
            }

            try
            {
                // Any exception from the strategy is kept in Error rather than reaching the
                // caller.
                pattern.SaveToFile(this.FileName, this.Parameter, this);
            }
            catch (Exception e)
            {
                this.Error = e;
            }

        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void Dispose()
        {
            // Suppressing finalization after the explicit dispose keeps the finalizer from calling
            // Save a second time.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        protected virtual void Dispose(bool disposing)
        {
            if (this.ReadOnly)
            {
                return;
            }

            this.Save();
        }

        ~Configuration()
        {
            // Runs for any instance that was never disposed, including the temporary copies made
            // by Load, which ReadOnly keeps from saving.
            Dispose(false);
        }
    }
}
