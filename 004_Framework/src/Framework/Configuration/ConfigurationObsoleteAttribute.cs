/*
 * Marker for fields or properties that holds no data of its own.
 */
using System;


namespace Framework.Configuration
{

    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class ConfigurationObsoleteAttribute : Attribute
    {
    }

}
