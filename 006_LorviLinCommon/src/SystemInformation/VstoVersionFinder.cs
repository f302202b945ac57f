/*
 * Tells whether a VSTO runtime is registered with at least a given major version and with every
 * named value present. Each VSTO key path is tried in the 32-bit view of HKEY_LOCAL_MACHINE and
 * then in the 64-bit view, and the first match ends the search.
 */
using System;
using System.Linq;
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;
using RegistryKey = Microsoft.Win32.RegistryKey;

namespace LorviLin.Common.SystemInformation
{
    public static class VstoVersionFinder
    {
        public static bool IsVstoIstalledWithMinVersionAndFeatures(int minVersion, string[] features)
        {
            using (var hklm32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
            using (var hklm64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
            {
                // Any stops at the first path that passes, and || skips the 64-bit view when the
                // 32-bit view already passes.
                return VSTOKeys.Constants.VstoKeys.Any(subKeyPath =>
                        CheckMinVersionAndFeatures(hklm32, subKeyPath, minVersion, features) ||
                        CheckMinVersionAndFeatures(hklm64, subKeyPath, minVersion, features));
            }
        }

        private static bool CheckMinVersionAndFeatures(RegistryKey root, string subKeyPath, int minVersion, string[] features)
        {
            using (var key = root.OpenSubKey(subKeyPath))
            {
                // A missing key fails. An empty features array passes, because All over nothing is
                // true. Each feature is the name of a value that must exist, whatever its content.
                return key != null
                    && GetVstoVersionInKey(key) >= minVersion
                    && features.All(feature => key.GetValue(feature) != null);
            }
        }

        private static int GetVstoVersionInKey(RegistryKey vstoKey)
        {
            // Only the major part counts: a Version value of "10.0.30319" gives 10. Text that does
            // not parse gives -1, which fails any minimum of 0 or more.
            return Version.TryParse(vstoKey.GetValue(nameof(Version)).ToString(), out var version) ? version.Major : -1;
        }
    }
}
