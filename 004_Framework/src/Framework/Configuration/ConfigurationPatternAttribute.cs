/*
 * Class-level attribute that stores a Pattern value and an optional parameter object, both fixed
 * when the attribute is built and exposed read-only.
 */
using System;


namespace Framework.Configuration
{

    [AttributeUsage(AttributeTargets.Class)]
    public class ConfigurationPatternAttribute : Attribute
    {

        private readonly object parameter;
        private readonly Pattern pattern;


        /// <summary>
        /// Without arguments the pattern is Xml and the parameter is null.
        /// </summary>
        public ConfigurationPatternAttribute()
        {
            pattern = Pattern.Xml;
            parameter = null;
        }


        public ConfigurationPatternAttribute(Pattern pattern)
        {
            this.pattern = pattern;
            parameter = null;
        }


        /// <summary>
        /// The parameter is kept as given, with no check against the pattern or for null.
        /// </summary>
        public ConfigurationPatternAttribute(Pattern pattern, object parameter)
        {
            this.pattern = pattern;
            this.parameter = parameter;
        }


        public Pattern Pattern
        {
            get
            {
                return pattern;
            }
        }


        /// <summary>
        /// Null unless the three-argument constructor was used.
        /// </summary>
        public object Parameter
        {
            get
            {
                return parameter;
            }
        }

    }

}
