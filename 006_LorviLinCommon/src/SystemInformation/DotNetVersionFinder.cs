/*
 * Reads the Release value that .NET Framework 4.5 and later setups write under the NDP\v4\Full key
 * in the 32-bit view of HKEY_LOCAL_MACHINE. The value is then either compared with a minimum or
 * mapped to a version label.
 */
using Microsoft.Win32;
using LorviLin.Common.SystemInformation.VSTOKeys;
using RegistryKey = Microsoft.Win32.RegistryKey;

namespace LorviLin.Common.SystemInformation
{
    public static class DotNetVersionFinder
    {
        public static bool IsDotNetInstalledWithMinRelease(int minRelease)
        {
            using (var installKey = GetDotNetKey())
            {
                var value = installKey?.GetValue("Release");
                // A missing key or value gives false; otherwise the result is true when Release is
                // at least minRelease. For example, 461808 against a minimum of 460798 gives true.
                return value != null && !((int)value < minRelease);
            }
        }

        public static string GetDotNetVersionFromRegistry()
        {
            using (RegistryKey installKey = GetDotNetKey())
            {
                var value = installKey?.GetValue("Release");
                // A missing key or value is reported as a version older than 4.5, since only 4.5
                // and later write Release.
                return value != null ? CheckFor45PlusVersion((int)value) : "earlier than 4.5";
            }
        }

        /// <summary>
        /// The returned subkey is null when it does not exist; the callers dispose it through
        /// using.
        /// </summary>
        public static RegistryKey GetDotNetKey()
        {
            return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\");
        }

        /// <summary>
        /// The thresholds are tested from the highest down, so the first one reached wins. For
        /// example, 394500 fails every check down to 394802, passes 394254 and gives "4.6.1".
        /// Values below 378389 fall through to the last line.
        /// </summary>
        private static string CheckFor45PlusVersion(int releaseKey)
        {
            if (releaseKey >= 461808)
                return "4.7.2 or later";

            if (releaseKey >= 461308)
                return "4.7.1";

            if (releaseKey >= 460798)
                return "4.7";

            if (releaseKey >= 394802)
                return "4.6.2";

            if (releaseKey >= 394254)
                return "4.6.1";

            if (releaseKey >= 393295)
                return "4.6";

            if (releaseKey >= 379893)
                return "4.5.2";

            if (releaseKey >= 378675)
                return "4.5.1";

            if (releaseKey >= 378389)
                return "4.5";

            return "No 4.5 or later version detected";
        }
    }
}
