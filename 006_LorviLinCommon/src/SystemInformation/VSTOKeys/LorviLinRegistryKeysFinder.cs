/*
 * Finds the registry entries of this add-in itself: per-user add-in keys under HKEY_USERS for each
 * logged-in user, add-in keys under HKEY_LOCAL_MACHINE in both registry views, and disabled-item
 * resiliency entries. The per-user and machine candidates are built by appending
 * "Jalbera.LorviLin.<application>" to the shared add-in paths, and only the keys that exist are
 * kept. The three lists are then merged with Union.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace LorviLin.Common.SystemInformation.VSTOKeys
{
    public class LorviLinRegistryKeysFinder
    {
        public static IEnumerable<RegistryKey> FindAllLorviLinRegistryKeys()
        {
            var usersKeys = FindLorviLinUsersKeys();
            var localMachineKeys = FindLorviLinLocalMachineKeys();
            var resiliencyKeys = FindLorviLinResiliencyKeys();

            // Union drops entries that RegistryKey equality treats as the same and keeps the
            // first-seen order: users, then local machine, then resiliency.
            return usersKeys.Union(localMachineKeys).Union(resiliencyKeys);
        }

        private static IEnumerable<RegistryKey> FindLorviLinUsersKeys()
        {
            var usersKeys = new List<UsersKey>();

            foreach (var loggedInUserName in RegistryKeyHelper.GetLoggedInUsersKeyNames())
            {
                foreach (var relativePath in GetLorviLinRegistryKeysRelativePath(Constants.UsersKeysRelativePathForAddins))
                {
                    // Joins the user's key name and the relative path with a backslash, which
                    // gives a path relative to HKEY_USERS.
                    var fullPath = Path.Combine(loggedInUserName, relativePath);

                    if (RegistryKeyHelper.FindRegistryKey(Registry.Users, fullPath, true))
                        usersKeys.Add(new UsersKey(fullPath));
                }
            }

            return usersKeys;
        }

        private static IEnumerable<RegistryKey> FindLorviLinLocalMachineKeys()
        {
            // Passing false selects the 64-bit view. On a 32-bit system a 64-bit view request
            // returns the 32-bit view, so one pass is enough there.
            var keys = FindLocalMachineKeysInView(false);
            if (!System.Environment.Is64BitOperatingSystem)
                return keys;

            var keys64 = FindLocalMachineKeysInView(true);
            // Except compares entries with RegistryKey equality, so a key found in both views is
            // listed once, as its entry from the first pass.
            keys.AddRange(keys64.Except(keys));
            return keys;
        }

        private static List<LocalMachineKey> FindLocalMachineKeysInView(bool use32View)
        {
            var localMachineKeys = new List<LocalMachineKey>();
            // Passing true opens the 32-bit view and false the 64-bit one; each found key records
            // which view it came from.
            var registryView = use32View ? RegistryView.Registry32 : RegistryView.Registry64;
            var relativePaths = GetLorviLinRegistryKeysRelativePath(Constants.LocalMachineKeysRelativePathForAddins).ToList();

            using (var hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView))
            {
                foreach (var relativePath in relativePaths)
                {
                    if (RegistryKeyHelper.FindRegistryKey(hklm, relativePath, true))
                        localMachineKeys.Add(new LocalMachineKey(registryView, relativePath, System.Environment.Is64BitOperatingSystem));
                }
            }

            return localMachineKeys;
        }

        private static IEnumerable<ResiliencyKey> FindLorviLinResiliencyKeys()
        {
            // Only disabled-item entries whose decoded name contains LORVILIN, ignoring case.
            return OfficeAddinsFinder.GetOfficeAddinsResiliencyKeys(true);
        }

        /// <summary>
        /// Produces one path per input path, in the same order, by appending a name built from the
        /// application that the input path yields. For example, if a path P yields Excel, the
        /// output is P\Jalbera.LorviLin.Excel.
        /// </summary>
        private static IEnumerable<string> GetLorviLinRegistryKeysRelativePath(List<string> registryKeysRelativePath)
        {
            var relativePath = new List<string>();

            foreach (var registryKeyRelativePath in registryKeysRelativePath)
            {
                var officeApplication = RegistryKeyHelper.GetOfficeApplicationFromPath(registryKeyRelativePath);
                var lorviLinRegistryKey = "Jalbera.LorviLin." + officeApplication;
                relativePath.Add(Path.Combine(registryKeyRelativePath, lorviLinRegistryKey));
            }

            return relativePath;
        }
    }
}
