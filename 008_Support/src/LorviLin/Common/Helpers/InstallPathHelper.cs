using System;
using System.Linq;
using LorviLin.Common.Config;

namespace LorviLin.Common.Helpers
{
    /// <summary>
    /// Where LorviLin is installed: the install folder of each manifest that the add-in's registry
    /// key holds, for the user and for the machine. Several paths mean several installs.
    /// </summary>
    public static class InstallPathHelper
    {
        public static string[] GetInstallPaths()
        {
            var manifests = new[]
            {
                SharedRegistryLocations.GetValueOfStorageSubKeyForUser(SharedRegistryLocations.ManifestRegistryValueName, true),
                SharedRegistryLocations.GetValueOfStorageSubKeyForMachine(SharedRegistryLocations.ManifestRegistryValueName, true)
            };
            return manifests.Where(manifest => !string.IsNullOrEmpty(manifest))
                .Select(manifest => SharedFileSystem.LorviLinInstallFolder(SharedFileSystem.GetBinariesFolder(manifest)))
                .Where(path => path != null)
                .Distinct(StringComparer.OrdinalIgnoreCase)
                .ToArray();
        }
    }
}
