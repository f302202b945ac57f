using System.Security.Principal;

namespace LorviLin.Common.Processes
{
    public static class CurrentProcess
    {
        public static bool ProcessIsRunningAsAdmin()
        {
            using (var identity = WindowsIdentity.GetCurrent())
            {
                return new WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator);
            }
        }
    }
}
