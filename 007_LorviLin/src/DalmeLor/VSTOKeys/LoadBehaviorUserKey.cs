/*
 * Restores the LoadBehavior value of per-user add-in registration keys under HKEY_USERS. Discovery
 * creates one instance for each name returned by GetLoggedInUsersKeyNames and each of three add-in
 * paths that FindRegistryKey reports as present. FixKeyIfNeeded opens the key writable, keeps the
 * value when it is 3 or 2, and otherwise writes 3. It returns true only when it wrote a value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;
using RegistryKey = Microsoft.Win32.RegistryKey;

namespace DalmeLor.VSTOKeys
{
    public class LoadBehaviorUserKey : IFixableKey
    {
        private readonly RegistryKey _baseKey;
        private readonly string _subPath;
        private const string ValueName = "LoadBehavior";
        private const int LoadAtStartup = 3;
        private const int LoadAtStartupUnloaded = 2;
        public string FullPath { get; }

        private ILogger Logger { get; }

        private LoadBehaviorUserKey(RegistryKey baseKey, string path, ILogger logger)
        {
            _baseKey = baseKey;
            _subPath = path;
            Logger = logger;

            // FullPath is the hive name joined to the sub path, such as
            // "HKEY_USERS\<sid>\SOFTWARE\...", and RegistryMonitors matches it against each
            // monitor's KeyFullName.
            FullPath = Path.Combine(_baseKey.Name, path);
        }

        public void FixKeyIfNeeded(object sender, EventArgs e)
        {
            FixKeyIfNeeded();
        }

        public bool FixKeyIfNeeded()
        {
            try {
                using (var key = _baseKey.OpenSubKey(_subPath, true))
                {
                    // A key that no longer exists is skipped quietly, with no log entry.
                    if (key == null)
                    {
                        return false;
                    }

                    // A missing value defaults to -1, which fails the check below, so it gets
                    // created as 3. A value stored as a non-integer makes the cast throw, and the
                    // catch logs it.
                    var value = (int?)key.GetValue(ValueName, -1);
                    // For example, 0 or 1 is replaced with 3, while 2 and 3 are left as they are.
                    if (value != LoadAtStartup && value != LoadAtStartupUnloaded)
                    {
                        key.SetValue(ValueName, LoadAtStartup);
                        Logger.Log($"{ValueName} restored in: {key.Name}");
                        return true;
                    }
                }
            }
            catch (Exception e)
            {
                // The full path is logged because the key handle may never have opened.
                Logger.Log($"Failed to restore {ValueName} in: {FullPath}{Environment.NewLine}{e.Message}");
            }

            return false;
        }

        private static readonly List<string> UserKeys = new List<string> {
            "SOFTWARE\\Microsoft\\Office\\Excel\\Addins\\Jalbera.LorviLin.Excel",
            "SOFTWARE\\Microsoft\\Office\\PowerPoint\\Addins\\Jalbera.LorviLin.PowerPoint",
            "SOFTWARE\\Microsoft\\Office\\Word\\Addins\\Jalbera.LorviLin.Word"
        };

        public static IEnumerable<IFixableKey> GetUsersKeysThatCanBeMonitored(ILogger logger)
        {
            var keysNames = new List<IFixableKey>();

            var userInstancesKeys = RegistryKeyHelper.GetLoggedInUsersKeyNames();
            foreach (var userSubKeyName in userInstancesKeys)
            {
                foreach (var userKey in UserKeys)
                {
                    var registryName = Path.Combine(userSubKeyName, userKey);
                    // Paths that are not found are skipped rather than created, so this class
                    // never adds add-in keys.
                    if (RegistryKeyHelper.FindRegistryKey(Registry.Users, registryName, true))
                    {
                        keysNames.Add(new LoadBehaviorUserKey(Registry.Users, registryName, logger));
                    }
                }
            }

            return keysNames;
        }
    }
}
