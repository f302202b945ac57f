using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using LorviLin.Common.Config;
using LorviLin.Common.Enums;

namespace LorviLin.Common.Processes
{
    /// <summary>
    /// The running Office applications, all or those of this Windows session, and those that loaded
    /// LorviLin from this install (a module of theirs lies in its binaries folder).
    /// </summary>
    public static class OfficeProcesses
    {
        private static readonly Dictionary<OfficeAppType, string> ProcessNames = new Dictionary<OfficeAppType, string>
        {
            { OfficeAppType.Excel, "EXCEL" },
            { OfficeAppType.PowerPoint, "POWERPNT" },
            { OfficeAppType.Word, "WINWORD" }
        };

        public static IEnumerable<Process> GetOfficeProcesses(OfficeAppType appType, bool startedFromCurrentInstallOnly, bool currentSessionOnly)
        {
            var sessionId = Process.GetCurrentProcess().SessionId;
            return Process.GetProcessesByName(ProcessNames[appType])
                .Where(process => !currentSessionOnly || process.SessionId == sessionId)
                .Where(process => !startedFromCurrentInstallOnly || LoadedFromCurrentInstall(process))
                .ToList();
        }

        public static int CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType? appType = null)
        {
            return AppTypes(appType).Sum(type => GetOfficeProcesses(type, true, true).Count());
        }

        public static int CountStartedOfficeAppsInCurrentSession()
        {
            return AppTypes(null).Sum(type => GetOfficeProcesses(type, false, true).Count());
        }

        private static IEnumerable<OfficeAppType> AppTypes(OfficeAppType? appType)
        {
            return appType.HasValue ? new[] { appType.Value } : ProcessNames.Keys.ToArray();
        }

        private static bool LoadedFromCurrentInstall(Process process)
        {
            try
            {
                return process.Modules.Cast<ProcessModule>()
                    .Any(module => module.FileName.StartsWith(FileSystem.BinariesFolder, StringComparison.OrdinalIgnoreCase));
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
