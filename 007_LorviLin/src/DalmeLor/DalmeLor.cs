using System.ServiceProcess;

namespace DalmeLor
{
    /// <summary>
    /// The Windows service: watches the add-in's registry keys from start to stop. A user hive
    /// is loaded at logon and unloaded at logoff, so the user monitors are updated then.
    /// </summary>
    public class DalmeLor : ServiceBase
    {
        public const string Name = "DalmeLor";

        private readonly RegistryMonitors _registryMonitors = new RegistryMonitors(new Logger());

        public DalmeLor()
        {
            ServiceName = Name;
            CanHandleSessionChangeEvent = true;
        }

        protected override void OnStart(string[] args)
        {
            if (!_registryMonitors.TryStartWatch())
            {
                ExitCode = 1;
                Stop();
            }
        }

        protected override void OnStop()
        {
            _registryMonitors.StopWatch();
        }

        protected override void OnSessionChange(SessionChangeDescription changeDescription)
        {
            if (changeDescription.Reason == SessionChangeReason.SessionLogon
                || changeDescription.Reason == SessionChangeReason.SessionLogoff)
            {
                _registryMonitors.UpdateUserMonitors();
            }
        }
    }
}
