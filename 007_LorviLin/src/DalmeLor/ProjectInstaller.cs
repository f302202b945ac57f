using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace DalmeLor
{
    /// <summary>
    /// Run by AssemblyInstaller (Support's -i) and installutil: registers DalmeLor as an automatic
    /// service of the local system account. The ServiceInstaller also registers the event source
    /// named after the service, "DalmeLor", which Logger writes under.
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : Installer
    {
        public ProjectInstaller()
        {
            Installers.Add(new ServiceProcessInstaller { Account = ServiceAccount.LocalSystem });
            Installers.Add(new ServiceInstaller { ServiceName = DalmeLor.Name, StartType = ServiceStartMode.Automatic });
        }
    }
}
