/*
 * Decides which reflected members take part in configuration and converts raw values into a
 * member's declared type, recursing through generic wrappers.
 */
using System;
using System.Linq;
using System.Reflection;

namespace Framework.Configuration
{
    public static class PatternMember
    {
        public static bool Ignore( MemberInfo mi )
        {
            switch( mi.MemberType )
            {
                case MemberTypes.Property:
                case MemberTypes.Field:
                    // Properties and fields are kept unless marked with
                    // ConfigurationIgnoreAttribute; passing false skips inherited attributes.
                    return mi.GetCustomAttributes( false ).Any( o => o is ConfigurationIgnoreAttribute );
                default:
                    // Methods, events, constructors and any other member kinds are always ignored.
                    return true;
            }
        }

        public static object Convert( object value, Type type )
        {
            // Null gives a new default instance for generic types, such as an empty List<int>, and
            // null otherwise.
            if( value == null ) { return type.IsGenericType ? Activator.CreateInstance( type ) : null; }

            if( !type.IsInterface && type.IsGenericType )
            {
                // For Nullable<int> and "5", the inner call yields 5, which is passed to a
                // one-argument constructor.
                return Activator.CreateInstance( type, new object[] { Convert( value, type.GetGenericArguments()[0] ) } );
            }

            if( type == value.GetType() )
            {
                return value;
            }

            if( type.IsEnum )
            {
                if( value is string )
                {
                    // Names are matched case-sensitively; numeric values map through ToObject.
                    return Enum.Parse( type, value as string );
                }
                else
                {
                    return Enum.ToObject( type, value );
                }
            }

            if( value is string && type == typeof( Guid ) )
            {
                return new Guid( value as string );
            }
            else if( value is string && type == typeof( Version ) )
            {
                return new Version( value as string );
            }

            // ChangeType needs an IConvertible value and throws otherwise.
            return System.Convert.ChangeType( value, type );
        }
    }
}
