/*
 * Resolves user names and drives the elevated restart. SessionUserName asks WMI's
 * Win32_ComputerSystem for the user of the interactive session and caches it, whereas
 * ProcessUserName reads the identity of this process's own token. RestartAsAdminIfNotAdmin does
 * nothing when the process is already elevated; otherwise it shows the message and relaunches
 * through ElevatedRunLauncher, which shuts the WPF application down once the elevated start
 * succeeds.
 */
using System;
using LorviLin.Common;
using LorviLin.Common.Processes;
using System.Linq;
using System.Management;
using System.Security.Claims;
using System.Security.Principal;
using Support.UI;

namespace Support
{
    internal class Context
    {
        private static string _sessionUserName;
        public static string SessionUserName
        {
            get
            {
                // An empty or null cache sends a new WMI query on each access, so only a non-empty
                // name is reused.
                if (string.IsNullOrEmpty(_sessionUserName))
                {
                    var userNameSearch = new ManagementObjectSearcher("SELECT UserName FROM Win32_ComputerSystem");
                    _sessionUserName = (string)userNameSearch.Get().Cast<ManagementBaseObject>().First()["UserName"];
                }
                if (_sessionUserName == null)
                {
                    throw new Exception("Could not resolve current session user.");
                }
                return _sessionUserName;
            }
        }

        public static string ProcessUserName => WindowsIdentity.GetCurrent().Name;

        public static void RestartAsAdminIfNotAdmin(string message, string title)
        {
            if (CurrentProcess.ProcessIsRunningAsAdmin() == false)
            {
                UserDialog.ShowMessageBox(message, title);
                ElevatedRunLauncher.RunElevated((App)System.Windows.Application.Current);
            }
        }
    }
}
