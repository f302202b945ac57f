using System;
using System.Diagnostics;
using System.Linq;
using LorviLin.Common.Enums;

namespace LorviLin.Common.Processes
{
    /// <summary>
    /// Kills the running Office applications, of this Windows session or all; the current process
    /// is killed only when asked, and last.
    /// </summary>
    public static class OfficeProcessesKiller
    {
        public static void KillAll(bool currentSessionOnly, bool killCurrentProcess)
        {
            var currentId = Process.GetCurrentProcess().Id;
            var processes = new[] { OfficeAppType.Excel, OfficeAppType.PowerPoint, OfficeAppType.Word }
                .SelectMany(appType => OfficeProcesses.GetOfficeProcesses(appType, false, currentSessionOnly))
                .OrderBy(process => process.Id == currentId)
                .ToList();
            foreach (var process in processes)
            {
                if (process.Id == currentId && !killCurrentProcess) continue;
                try
                {
                    process.Kill();
                }
                catch (Exception)
                {
                    // A process that has already ended, or that this user may not end, is left.
                }
            }
        }
    }
}
