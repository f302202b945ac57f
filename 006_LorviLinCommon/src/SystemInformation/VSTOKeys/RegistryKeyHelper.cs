/*
 * Static registry helpers used by the key classes. They cover existence checks, reading
 * LoadBehavior and FriendlyName as text, listing HKEY_USERS subkeys, building Office version
 * strings, keeping only the versions a user hive has keys for, and taking the application name
 * from a key path.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Win32;
using LorviLin.Common.Enums;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.SystemInformation.VSTOKeys
{
    public static class RegistryKeyHelper
    {
        public static bool FindRegistryKey(Microsoft.Win32.RegistryKey baseKey, string relativeKeyPath,
            bool needWriteAccess)
        {
            // Any exception, for example access denied when write access is requested, is reported
            // as false, so callers read false as "cannot be opened this way".
            try
            {
                using var key = baseKey.OpenSubKey(relativeKeyPath, needWriteAccess);
                return key != null;
            }
            catch
            {
                return false;
            }
        }
        
        public static string GetKeyLoadBehaviorValue(Microsoft.Win32.RegistryKey baseKey, string relativeKeyPath)
        {
            using var key = baseKey.OpenSubKey(relativeKeyPath);
            // A missing key or value gives ""; a DWORD such as 3 becomes "3".
            return key?.GetValue(Constants.LoadBehavior, "").ToString() ?? "";
        }

        public static string GetKeyFriendlyName(Microsoft.Win32.RegistryKey baseKey, string relativeKeyPath)
        {
            using var key = baseKey.OpenSubKey(relativeKeyPath);
            return key?.GetValue(Constants.FriendlyName, "").ToString() ?? "";
        }

        public static IEnumerable<string> GetLoggedInUsersKeyNames()
        {
            // Drops subkeys whose names end in "Classes", leaving the user hive names.
            return Microsoft.Win32.Registry.Users.GetSubKeyNames().Where(name => !name.EndsWith("Classes"));
        }

        public static string? ConvertHexToString(byte[] bytes)
        {
            // Decodes the bytes as UTF-16 little-endian text.
            return Encoding.Unicode.GetString(bytes);
        }

        public static IEnumerable<string> GetVersionStrings()
        {
            return System.Enum.GetValues(typeof(OfficeVersions)).Cast<OfficeVersions>().Select(GetVersionString).ToList();
        }

        public static string GetVersionString(OfficeVersions version)
        {
            // The enum's integer value plus ".0"; a member with value 16 gives "16.0".
            return $"{((int)version)}.0";
        }

        public static IEnumerable<string> GetValidVersionStrings(string userBaseKey)
        {
            return GetVersionStrings().Where(version => IsValidOfficeVersion(userBaseKey, version)).ToList();
        }

        /// <summary>
        /// A version counts only if the Excel, PowerPoint and Word keys for it all exist under the
        /// user hive and can be opened for writing.
        /// </summary>
        private static bool IsValidOfficeVersion(string userBasKey, string version)
        {
            return Constants.ParentKeysForResiliency.All(key =>
                FindRegistryKey(Microsoft.Win32.Registry.Users, Path.Combine(userBasKey, string.Format(key, version)), true));
        }

        /// <summary>
        /// Takes the second-to-last path segment: "SOFTWARE\Microsoft\Office\Word\Addins" splits
        /// into five parts and index 3 gives "Word"; a path with no backslash gives "".
        /// </summary>
        public static string GetOfficeApplicationFromPath(string path)
        {
            var splittedPath = path.Split('\\');
            var officeApplicationIndex = (splittedPath.Length) - 2;
            return officeApplicationIndex < 0 ? "" : splittedPath[officeApplicationIndex];
        }
    }
}
