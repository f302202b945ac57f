/*
 * Removes entries that name LorviLin from Office's per-user Resiliency\DisabledItems keys.
 * Discovery builds version strings from the OfficeVersions enum, keeps a version for a user only
 * when all three application keys exist for it, and then opens or creates a DisabledItems key
 * under each application. Only the full name is stored, and FixKeyIfNeeded reopens the key
 * relative to HKEY_USERS, deletes the first value whose binary data, once converted to text,
 * contains "LORVILIN", and returns true.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using LorviLin.Common.Enums;
using LorviLin.Common.Extensions;
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace DalmeLor.VSTOKeys
{
    public class ResiliencyKey : IFixableKey
    {
        public string FullPath { get; }

        private ILogger Logger { get; }

        private ResiliencyKey(string name, ILogger logger)
        {
            FullPath = name;
            Logger = logger;
        }

        public void FixKeyIfNeeded(object sender, EventArgs e)
        {
            FixKeyIfNeeded();
        }

        public bool FixKeyIfNeeded()
        {
            try
            {
                // SubName strips the hive prefix, because OpenSubKey takes a path relative to
                // Registry.Users.
                using (var key = Registry.Users.OpenSubKey(SubName, true))
                {
                    if (key == null)
                    {
                        return false;
                    }

                    // Only one matching value is deleted per call, and the rest wait for a later
                    // call. A value that is not binary makes the byte[] cast throw, which ends the
                    // scan and goes to the catch.
                    var subValueNames = key.GetValueNames();
                    foreach (var value in subValueNames)
                    {
                        // Each value is converted from binary to text and matched
                        // case-insensitively on "LORVILIN".
                        if (RegistryKeyHelper.ConvertHexToString((byte[])key.GetValue(value, "")).ContainsWithStringComparison("LORVILIN", StringComparison.OrdinalIgnoreCase))
                        {
                            key.DeleteValue(value);
                            Logger.Log($"Disabling key removed in: {FullPath}");
                            return true;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Log($"Failed to remove Disabling key in: {FullPath}{Environment.NewLine}{e.Message}");
            }

            return false;
        }

        /// <summary>
        /// The hive name plus one backslash is removed, so "HKEY_USERS\&lt;sid&gt;\SOFTWARE\..."
        /// becomes "&lt;sid&gt;\SOFTWARE\...".
        /// </summary>
        private string SubName => FullPath.Remove(0, Registry.Users.Name.Length + 1);

        private static readonly List<string> ParentKeys = new List<string> {
            "SOFTWARE\\Microsoft\\Office\\{0}\\Excel",
            "SOFTWARE\\Microsoft\\Office\\{0}\\PowerPoint",
            "SOFTWARE\\Microsoft\\Office\\{0}\\Word"
        };

        /// <summary>
        /// Each enum value is formatted as a registry version string, so a value of 15 becomes
        /// "15.0".
        /// </summary>
        private static readonly List<string> OfficeVersionStrings = Enum.GetValues(typeof(OfficeVersions))
            .Cast<int>()
            .Select(v => $"{v}.0")
            .ToList();

        public static IEnumerable<IFixableKey> GetUsersKeysThatCanBeMonitored(ILogger logger)
        {
            var keysNames = new List<IFixableKey>();

            var userInstancesKeys = RegistryKeyHelper.GetLoggedInUsersKeyNames();
            foreach (var userSubKeyName in userInstancesKeys)
            {
                foreach (var version in GetValidVersionStrings(userSubKeyName))
                {
                    foreach (var parentKey in ParentKeys)
                    {
                        var parentRegistryName = Path.Combine(userSubKeyName, string.Format(parentKey, version));
                        // The existence check comes before opening, so versions or applications
                        // that are not installed for a user are skipped.
                        if (RegistryKeyHelper.FindRegistryKey(Registry.Users, parentRegistryName, true))
                        {
                            using (var registryKey = Registry.Users.OpenSubKey(parentRegistryName, true))
                            {
                                // CreateSubKey opens the key or creates it, so discovery itself
                                // can write "Resiliency\DisabledItems" into the registry. The
                                // handles are disposed at once and only the name is kept.
                                using (var subKey = registryKey.CreateSubKey("Resiliency\\DisabledItems"))
                                {
                                    keysNames.Add(new ResiliencyKey(subKey.Name, logger));
                                }
                            }
                        }
                    }
                }
            }

            return keysNames;
        }

        private static IEnumerable<string> GetValidVersionStrings(string userBaseKey)
        {
            // ToList evaluates eagerly, so the version check runs once per user, before the loops.
            return OfficeVersionStrings.Where(version => IsValidOfficeVersion(userBaseKey, version)).ToList();
        }

        private static bool IsValidOfficeVersion(string userBasKey, string version)
        {
            // A version counts only if the Excel, PowerPoint and Word keys all exist, so one
            // missing application drops that version for all three.
            return ParentKeys.All(key => RegistryKeyHelper.FindRegistryKey(Registry.Users, Path.Combine(userBasKey, string.Format(key, version)), true));
        }
    }
}
