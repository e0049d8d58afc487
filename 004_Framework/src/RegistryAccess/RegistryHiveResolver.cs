/*
 * Maps each RegistryHive enum value to the matching static root key on Microsoft.Win32.Registry,
 * so callers can get an open root key from an enum.
 */
using Microsoft.Win32;


namespace RegistryAccess
{

    internal class RegistryHiveResolver
    {

        public static RegistryKey GetRootKey(RegistryHive hive)
        {
            // The switch covers seven hives, each returning the matching Registry field.
            switch (hive)
            {
                case RegistryHive.ClassesRoot:
                    return Registry.ClassesRoot;
                case RegistryHive.CurrentUser:
                    return Registry.CurrentUser;
                case RegistryHive.LocalMachine:
                    return Registry.LocalMachine;
                case RegistryHive.Users:
                    return Registry.Users;
                case RegistryHive.PerformanceData:
                    return Registry.PerformanceData;
                case RegistryHive.CurrentConfig:
                    return Registry.CurrentConfig;
                case RegistryHive.DynData:
                    return Registry.DynData;
                // Any value outside those cases, such as an enum cast from an undefined integer,
                // falls back to CurrentUser and never throws.
                default:
                    return Registry.CurrentUser;
            }
        }

    }

}
