using System;
using System.IO;
using System.Linq;
using LorviLin.Common.Config;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace LorviLin.Common.Helpers
{
    public static class InstallPathHelper
    {
        /// <summary>
        /// The install folders of LorviLin on this machine, from the manifests its add-in keys point at.
        /// </summary>
        public static string[] GetInstallPaths()
        {
            return LorviLinRegistryKeysFinder.FindAllLorviLinRegistryKeys()
                .Select(ReadManifest)
                .Where(manifest => !string.IsNullOrEmpty(manifest))
                .Select(manifest => SharedFileSystem.LorviLinInstallFolder(Path.GetDirectoryName(SharedFileSystem.GetBinariesFolder(manifest))))
                .Where(folder => folder != null)
                .Distinct(StringComparer.OrdinalIgnoreCase)
                .ToArray();
        }

        private static string ReadManifest(SystemInformation.VSTOKeys.RegistryKey key)
        {
            using (var registryKey = key.BaseKey.OpenSubKey(key.SubPath))
            {
                return registryKey?.GetValue(SharedRegistryLocations.ManifestRegistryValueName) as string;
            }
        }
    }
}
