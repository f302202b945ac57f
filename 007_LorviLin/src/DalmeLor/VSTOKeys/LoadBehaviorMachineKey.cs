using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;
using RegistryKey = Microsoft.Win32.RegistryKey;

namespace DalmeLor.VSTOKeys
{
    /// <summary>
    /// LoadBehavior value of one add-in key under HKEY_LOCAL_MACHINE, in one registry view. Like the
    /// user keys, it is kept at 3 or 2.
    /// </summary>
    public class LoadBehaviorMachineKey : IFixableKey
    {
        private const int LoadAtStartup = 3;
        private const int LoadAtStartupUnloaded = 2;

        public string FullPath { get; }

        public string SubPath { get; }

        public RegistryView View { get; }

        private ILogger Logger { get; }

        private LoadBehaviorMachineKey(RegistryView view, string subPath, ILogger logger)
        {
            View = view;
            SubPath = subPath;
            Logger = logger;

            // The 32-bit view of a 64-bit system lives under Wow6432Node.
            var isWow6432Node = view == RegistryView.Registry32 && Environment.Is64BitOperatingSystem;
            FullPath = Path.Combine(Registry.LocalMachine.Name, isWow6432Node ? subPath.Replace("SOFTWARE", @"SOFTWARE\Wow6432Node") : subPath);
        }

        public void FixKeyIfNeeded(object sender, EventArgs e)
        {
            FixKeyIfNeeded();
        }

        public bool FixKeyIfNeeded()
        {
            try
            {
                using (var baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, View))
                using (var key = baseKey.OpenSubKey(SubPath, true))
                {
                    if (key == null)
                    {
                        return false;
                    }

                    var value = (int?)key.GetValue(Constants.LoadBehavior, -1);
                    if (value != LoadAtStartup && value != LoadAtStartupUnloaded)
                    {
                        key.SetValue(Constants.LoadBehavior, LoadAtStartup);
                        Logger.Log($"{Constants.LoadBehavior} restored in: {FullPath}");
                        return true;
                    }
                }
            }
            catch (Exception e)
            {
                Logger.Log($"Failed to restore {Constants.LoadBehavior} in: {FullPath}{Environment.NewLine}{e.Message}");
            }

            return false;
        }

        /// <summary>
        /// Returns one key per registry view and add-in folder of Constants, only where the
        /// add-in's key exists and can be written.
        /// </summary>
        public static IEnumerable<LoadBehaviorMachineKey> GetMachineKeysThatCanBeMonitored(ILogger logger)
        {
            var keys = new List<LoadBehaviorMachineKey>();
            var openedViews = new List<RegistryView>();
            var views = Environment.Is64BitOperatingSystem ? new[] { RegistryView.Registry64, RegistryView.Registry32 } : new[] { RegistryView.Default };
            foreach (var view in views)
            {
                using (var hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view))
                {
                    // Mono has a single registry and opens every view as Default: it is read once.
                    if (openedViews.Contains(hklm.View))
                    {
                        continue;
                    }

                    openedViews.Add(hklm.View);
                    foreach (var addinsPath in Constants.LocalMachineKeysRelativePathForAddins)
                    {
                        var subPath = Path.Combine(addinsPath, "Jalbera.LorviLin." + RegistryKeyHelper.GetOfficeApplicationFromPath(addinsPath));
                        if (RegistryKeyHelper.FindRegistryKey(hklm, subPath, true))
                        {
                            keys.Add(new LoadBehaviorMachineKey(hklm.View, subPath, logger));
                        }
                    }
                }
            }

            return keys;
        }
    }
}
