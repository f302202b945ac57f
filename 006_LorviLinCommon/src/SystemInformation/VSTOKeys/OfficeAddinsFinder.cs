/*
 * Lists the Office add-in entries found in the registry from three sources. The first is each
 * subkey under the shared add-in paths of each logged-in user in HKEY_USERS. The second is each
 * subkey under the HKEY_LOCAL_MACHINE add-in paths, in both registry views. The third is each
 * value under the Resiliency\DisabledItems key of each user and Office version.
 * FindAllOfficeAddins concatenates the three lists and sorts them by application;
 * LorviLinRegistryKeysFinder also calls GetOfficeAddinsResiliencyKeys with its filter turned on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Microsoft.Win32;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.SystemInformation.VSTOKeys
{
    /// <summary>
    /// Used to find Office add-ins
    /// </summary>
    public static class OfficeAddinsFinder
    {
        public static IEnumerable<RegistryKey> FindAllOfficeAddins()
        {
            var registryKeys = new List<RegistryKey>();

            registryKeys.AddRange(GetOfficeAddinsInUsersRegistry());
            registryKeys.AddRange(GetOfficeAddinsInLocalMachineRegistry());
            registryKeys.AddRange(GetOfficeAddinsResiliencyKeys(false));

            // OrderBy is stable, so within one application the users entries stay ahead of the
            // local machine ones, and all resiliency entries sort under the label "Office".
            return registryKeys.OrderBy(reg => reg.OfficeApplication).ToList();
        }

        private static IEnumerable<RegistryKey> GetOfficeAddinsInUsersRegistry()
        {
            var usersKeys = new List<UsersKey>();

            foreach (var userRegistryKey in RegistryKeyHelper.GetLoggedInUsersKeyNames())
            {
                foreach (var addInKeysInUserRegistry in Constants.UsersKeysRelativePathForAddins)
                {
                    var path = Path.Combine(userRegistryKey, addInKeysInUserRegistry);
                    // Opened read-only; a null result means this user has no such path, and the
                    // path is skipped.
                    var addInKeysInRegistry = Registry.Users.OpenSubKey(path, false);

                    if (addInKeysInRegistry != null)
                    {
                        foreach (var addInKeyName in addInKeysInRegistry.GetSubKeyNames())
                        {
                            // Creates one entry per add-in subkey name; its application comes from
                            // the parent path, not from the add-in name.
                            var usersKey = new UsersKey(Path.Combine(path, addInKeyName))
                            {
                                OfficeApplication = RegistryKeyHelper.GetOfficeApplicationFromPath(path)
                            };

                            usersKeys.Add(usersKey);
                        }
                    }
                }

            }

            return usersKeys;
        }

        private static IEnumerable<LocalMachineKey> GetOfficeAddinsInLocalMachineRegistry()
        {
            var keys = new List<LocalMachineKey>();
            keys.AddRange(GetAddinsInLocalMachineView(false));

            // On a 32-bit system the 64-bit view request below returns the 32-bit view, so only
            // the first pass, made with false, is kept.
            if (!System.Environment.Is64BitOperatingSystem)
                return keys;

            var keys64 = GetAddinsInLocalMachineView(true);
            // Drops entries from the second view that equal one from the first view under
            // RegistryKey equality.
            keys.AddRange(keys64.Except(keys));
            return keys;
        }

        private static IEnumerable<LocalMachineKey> GetAddinsInLocalMachineView(bool use32View)
        {
            var registryView = use32View ? RegistryView.Registry32 : RegistryView.Registry64;
            var localMachineKeys = new List<LocalMachineKey>();
            
            using (var hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView))
            {
                foreach (var addInKeysInLocalMachine in Constants.LocalMachineKeysRelativePathForAddins)
                {
                    var addInKeysInRegistry = hklm.OpenSubKey(addInKeysInLocalMachine);

                    if (addInKeysInRegistry != null)
                    {
                        foreach (var addinKeyName in addInKeysInRegistry.GetSubKeyNames())
                        {
                            // hklm.View records which registry view was actually opened for this
                            // entry.
                            var localMachineKey = new LocalMachineKey(hklm.View, Path.Combine(addInKeysInLocalMachine, addinKeyName), System.Environment.Is64BitOperatingSystem)
                            {
                                OfficeApplication = RegistryKeyHelper.GetOfficeApplicationFromPath(addInKeysInLocalMachine)
                            };

                            localMachineKeys.Add(localMachineKey);
                        }
                    }
                }
            }

            return localMachineKeys;
        }

        public static IEnumerable<ResiliencyKey> GetOfficeAddinsResiliencyKeys(bool onlyLorviLinKeys)
        {
            var resiliencyKeys = new List<ResiliencyKey>();

            foreach (var userName in RegistryKeyHelper.GetLoggedInUsersKeyNames())
            {
                // Only the version strings that RegistryKeyHelper reports as valid for this user
                // are tried.
                foreach (var versionString in RegistryKeyHelper.GetValidVersionStrings(userName))
                {
                    foreach (var parentKeyForResiliency in Constants.ParentKeysForResiliency)
                    {
                        // For a user key name U, a version V and a parent pattern P, the path is
                        // U, then P with {0} replaced by V, then Resiliency\DisabledItems,
                        // relative to HKEY_USERS. Keys that do not exist are skipped.
                        var resiliencyKeyName = Path.Combine(userName,
                            string.Format(parentKeyForResiliency, versionString), @"Resiliency\DisabledItems");

                        using (var resiliencyKey = Registry.Users.OpenSubKey(resiliencyKeyName, false))
                        {
                            if (resiliencyKey is null)
                                continue;

                            // Each disabled add-in is going to contain a '1' value in binary
                            // where we can find the name of the disabled add-in
                            foreach (var valueName in resiliencyKey.GetValueNames())
                            {
                                // Each value is read as binary data, and ConvertHexToString turns
                                // its bytes into the text kept as the add-in's friendly name.
                                var addinFriendlyName = RegistryKeyHelper.ConvertHexToString((byte[])resiliencyKey.GetValue(valueName, string.Empty));

                                // With the filter on, only names containing LORVILIN in any letter
                                // case are kept; with it off, every value becomes an entry.
                                if (onlyLorviLinKeys && !addinFriendlyName.ContainsWithStringComparison("LORVILIN", StringComparison.OrdinalIgnoreCase))
                                    continue;

                                // All entries from one DisabledItems key share the same path and
                                // differ only by their friendly name.
                                var registryKey = new ResiliencyKey(Registry.Users, resiliencyKeyName)
                                {
                                    AddinFriendlyName = addinFriendlyName,
                                    OfficeApplication = "Office"
                                };

                                resiliencyKeys.Add(registryKey);
                            }
                        }
                    }
                }
            }

            return resiliencyKeys;
        }
    }
}
