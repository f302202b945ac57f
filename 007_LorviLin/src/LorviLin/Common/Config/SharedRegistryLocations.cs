/*
 * Builds registry paths shared by the installer and the add-in, and reads string values from them.
 * It reads version values under a fixed Windows uninstall key, and settings under the Excel add-in
 * key for the current user or for the machine. Every read returns null when the key or value is
 * missing or when the value is not a string.
 */
using System;
using Microsoft.Win32;
// ReSharper disable StringLiteralTypo

namespace LorviLin.Common.Config
{
    /// <summary>
    /// Shared between the installer and the Addin, so default values MUST be the same
    /// </summary>
    public static class SharedRegistryLocations
    {
        private const string AddinKeyName = "Jalbera.LorviLin.Excel";
        public const string ManifestRegistryValueName = "Manifest";
        private const string LocalMachineHive = "HKEY_LOCAL_MACHINE";
        private const string CurrentUserHive = "HKEY_CURRENT_USER";
        private const string Software = "\\Software\\";
        private const string SoftwareWow6432Node = "\\Software\\Wow6432Node\\";

        //NOTE: Removing or changing this key value can cause manual installation errors and won't allow the upgrade or uninstall process to run properly
        private const string UninstallKeyRelativePath = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\{BB9427B5-04E8-4086-AB3A-7473EE1EB9D3}";

        public static string GetVersionFromCurrentUser(string valueName)
        {
            // Registry.GetValue needs a full path that starts with the hive name, so the hive text
            // is put in front of the relative uninstall path.
            return GetValueAsString(CurrentUserHive + "\\" + UninstallKeyRelativePath + "\\", valueName);
        }

        public static string GetVersionFromLocalMachineX64(string valueName)
        {
            return GetFromLocalMachineForcingX64(UninstallKeyRelativePath, valueName);
        }

        private static string GetFromLocalMachineForcingX64(string keyRelativePath, string name)
        {
            // Opening the 64-bit view explicitly reads the native machine key even from a 32-bit
            // process. A missing subkey gives null through the ?. operator.
            return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(keyRelativePath)?.GetValue(name) as string;
        }

        private static string GetValueAsString(string keyPath, string name)
        {
            return Registry.GetValue(keyPath, name, null) as string;
        }

        public static string SettingsStorageKeyPath(bool getMachineKey = false, bool useRealAddinKey = false)
        {
            var keyPath = (getMachineKey ? LocalMachineHive : CurrentUserHive) + Software + "Microsoft\\Office\\Excel\\Addins\\" + AddinKeyName + "\\";
            // Only a 32-bit process on a 64-bit OS that asks for the machine key is sent to the
            // 32-bit branch. For example, "HKEY_LOCAL_MACHINE\Software\Microsoft\..." becomes
            // "HKEY_LOCAL_MACHINE\Software\Wow6432Node\Microsoft\...".
            if (getMachineKey && Environment.Is64BitOperatingSystem && !Environment.Is64BitProcess)
            {
                return keyPath.Replace(Software, SoftwareWow6432Node);
            }
            return keyPath;
        }

        public static string GetValueOfStorageSubKeyForUser(string name, bool useRealAddinKey)
        {
            return GetValueAsString(SettingsStorageKeyPath(false, useRealAddinKey), name);
        }

        public static string GetValueOfStorageSubKeyForMachine(string name, bool useRealAddinKey)
        {
            return GetValueAsString(SettingsStorageKeyPath(true, useRealAddinKey), name);
        }

    }
}
