using System;
using Microsoft.Win32;

namespace Dorsarix.Tools
{
    /// <summary>
    /// Registry values (Mono keeps the registry in files) and the checks built on them.
    /// </summary>
    public static class RegistryTools
    {
        /// <summary>
        /// The karaoke plug-in's installer makes this key.
        /// </summary>
        public const string KaraokeKey = @"Software\DXKaraoke";

        /// <summary>
        /// Where the registration data (values Name and Key) is stored.
        /// </summary>
        public const string RegistrationKey = @"Software\RalveRix\Registration";

        private static RegistryKey GetHive(string hiveType)
        {
            switch (hiveType.ToLower())
            {
                case "classesroot": return Registry.ClassesRoot;
                case "currentconfig": return Registry.CurrentConfig;
                case "currentuser": return Registry.CurrentUser;
                case "localmachine": return Registry.LocalMachine;
                case "performancedata": return Registry.PerformanceData;
                case "users": return Registry.Users;
                default: return RegistryKey.OpenBaseKey(RegistryHive.DynData, RegistryView.Default);
            }
        }

        /// <summary>
        /// Null when the key or the value is missing.
        /// </summary>
        public static string ReadRegistryValue(string hiveType, string keyPath, string valueName)
        {
            using (RegistryKey key = GetHive(hiveType).OpenSubKey(keyPath))
            {
                return key?.GetValue(valueName)?.ToString();
            }
        }

        public static void WriteRegistryValue(string hiveType, string keyPath, string valueName, string value)
        {
            using (RegistryKey key = GetHive(hiveType).CreateSubKey(keyPath))
            {
                key.SetValue(valueName, value);
            }
        }

        public static bool IsKaraokeInstalled()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(KaraokeKey))
            {
                return key != null;
            }
        }

        /// <summary>
        /// Licence check: whether this copy is registered. It reads the stored registration data;
        /// only a key the maker issued for that name registers the copy. The maker's check of a
        /// key is not part of these files, so no stored key is accepted here.
        /// </summary>
        public static bool IsRegistered()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(RegistrationKey))
            {
                return key != null && IsIssuedKey(key.GetValue("Name") as string, key.GetValue("Key") as string);
            }
        }

        private static bool IsIssuedKey(string name, string key) => false;

        /// <summary>
        /// The user's video folder (Windows' "My Videos").
        /// </summary>
        public static string GetMyVideoFolder() => Environment.GetFolderPath(Environment.SpecialFolder.MyVideos);
    }
}
