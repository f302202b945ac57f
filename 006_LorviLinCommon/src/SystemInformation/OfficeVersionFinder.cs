using System.Collections.Generic;
using System.Diagnostics;
using Microsoft.Win32;
using LorviLin.Common.Config;

namespace LorviLin.Common.SystemInformation
{
    public static class OfficeVersionFinder
    {
        private const string InstallKeyPattern = @"SOFTWARE\Microsoft\Office\{0}\Excel\InstallRoot";

        public static string GetDetailedOfficeVersion()
        {
            var installationPath = GetInstallationPath();
            // When no install is found, tests get a fixed version string and other callers get
            // null.
            if (installationPath is null)
            {
                return EnvironmentDetector.IsRunningFromTests
                    ? "1.3.3.7"
                    : null;
            }

            // The registry Path is joined by plain concatenation, so it must end with a directory
            // separator for the file to be found.
            return FileVersionInfo.GetVersionInfo(installationPath + "EXCEL.EXE").FileVersion;
        }

        /// <summary>
        /// Gets the path of Excel's installation directory.
        /// </summary>
        private static string GetInstallationPath()
        {
            // Not sure the fallback from 32-bit view to 64-bit views is utile as there probably is at most 1 installation of Office
            // but taking no chance. Priority to 32-bit is to be consistent with the constructor of RegistryKey
            // No priority to 64-bit to be consistent with MS recommendation concerning registry key of type ClickToRun: https://docs.microsoft.com/en-us/office/troubleshoot/office-suite-issues/clicktorun-virtualization2x-programs-detected#cause
            return GetPathOrNull(RegistryView.Registry32) ?? GetPathOrNull(RegistryView.Registry64);
        }

        private static string GetPathOrNull(RegistryView registryView)
        {
            // Tried newest first; the first version key holding a string Path value wins, so an
            // older key is used only when no newer one has a path.
            var keysVersions = new List<string>
            {
                "16.0",
                "15.0",
                "14.0",
                "12.0"
            };

            foreach (var version in keysVersions)
            {
                var path = string.Format(InstallKeyPattern, version);
                using (var hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView))
                {
                    using (var key = hklm.OpenSubKey(path, false))
                    {
                        if (key?.GetValue("Path") is string officePath)
                        {
                            return officePath;
                        }
                    }
                }
            }

            return null;
        }
    }
}
