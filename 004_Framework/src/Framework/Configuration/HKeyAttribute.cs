/*
 * Field or property attribute that turns a RegistryHive into its root RegistryKey.
 */
using System;
using Microsoft.Win32;
using RegistryAccess;


namespace Framework.Configuration
{

    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class HKeyAttribute : Attribute
    {

        public HKeyAttribute(RegistryHive hKey)
        {
            // Resolved once, here; the public setter can later replace it.
            HKey = RegistryHiveResolver.GetRootKey(hKey);
        }


        public RegistryKey HKey { get; set; }

    }

}
