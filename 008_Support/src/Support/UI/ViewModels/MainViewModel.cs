/*
 * Backs the support window: each command clears the current view, fills one section (check
 * results, system information or add-in investigation) and raises change notifications for every
 * property, so the visibility flags are recomputed. Checks and the service installation write
 * through a UILogger into an observable list whose changes refresh the joined Logs text.
 * Reactivation, deactivation and service installation need elevation and go through Context to
 * relaunch as administrator.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;
using System.Windows.Forms;
using System.Windows.Input;
using Support.Checks.Bits;
using Support.Checks.Endpoints;
using Support.Checks.InstallFolderPermissions;
using Support.Checks.OfficeVersion;
using Support.Checks.Prerequisites;
using Support.Checks.SharedFolderAccess;
using Support.Checks.LorviLinInstallChecker;
using Support.Reactivation;
using Support.UI.Commands;
using LorviLin.Common;
using LorviLin.Common.Processes;
using LorviLin.Common.Wpf;
using LorviLin.Engine.Support;
using LorviLin.Engine.Tools.Debugging;
using LorviLin.Engine.Tools.Licensing;
using System.Linq;

namespace Support.UI.ViewModels
{
    public class MainViewModel : NotifyPropertyChangedBase
    {

        /// <summary>
        /// ClearAll leaves this field alone; GatherSystemInformation overwrites it only when a
        /// license loads.
        /// </summary>
        private LicenseInformation _license;
        readonly ObservableCollection<string> _logs = new ObservableCollection<string>();
        readonly UILogger _logger;

        /// <summary>
        /// Rebuilt from the whole list on every read, with one message per line.
        /// </summary>
        public string Logs => string.Join("\n", _logs);

        public static string WindowTitle => "LorviLin Support";

        public static bool CurrentProcessIsNotRunningAsAdmin => CurrentProcess.ProcessIsRunningAsAdmin() == false;

        /// <summary>
        /// Each read of these properties creates a new ActionCommand that wraps the named method.
        /// </summary>
        public ICommand InvestigateAddinConflictsCommand => new ActionCommand(InvestigateAddinConflicts);
        public ICommand CheckForIssuesLorviLinCommand => new ActionCommand(CheckForIssues);
        public ICommand ReactivateLorviLinCommand => new ActionCommand(ReactivateLorviLin);
        public ICommand DeactivateLorviLinCommand => new ActionCommand(DeactivateLorviLin);
        public ICommand RestartUsingAdminRightsCommand => new ActionCommand(RestartUsingAdminRights);
        public ICommand InstallReactivationServiceCommand => new ActionCommand(InstallReactivationService);
        public ICommand TestEndpointCommand => new ActionCommand(TestEndpoint);
        public ICommand GatherSystemInformationCommand => new ActionCommand(GatherSystemInformation);
        public ICommand SendToSupportCommand => new ActionCommand(SendToSupport);

        /// <summary>
        /// Built anew on every read, so a replaced _applicationCollection and the current _license
        /// are picked up. The license container always holds exactly one entry, which is null until
        /// a license has loaded.
        /// </summary>
        public CompositeCollection SystemInfosCollection
        {
            get
            {
                var compositeCollection = new CompositeCollection
                {
                    new CollectionContainer
                    {
                        Collection = _applicationCollection
                    },
                    new CollectionContainer
                    {
                        Collection = new ObservableCollection<LicenseInformation>() {_license}
                    }                
                };
                return compositeCollection;
            }
        }
        /// <summary>
        /// Reads the registry again on every access, including through GetLorviLinRegistryKeys.
        /// </summary>
        public OfficeAddinsViewModel OfficeAddinsViewModel => OfficeAddinsViewModel.Create();

        /// <summary>
        /// Not readonly because GatherSystemInformation replaces it with a newly gathered
        /// collection; ClearAll clears whichever instance is current.
        /// </summary>
        ObservableCollection<ApplicationInformation> _applicationCollection = new ObservableCollection<ApplicationInformation>();
        public ObservableCollection<CheckViewModel> ChecksViewModels { get; } = new ObservableCollection<CheckViewModel>();

        /// <summary>
        /// The placeholder shows only while none of the three sections has content.
        /// </summary>
        public bool PlaceholderVisible => ChecksVisible == false && SystemInfoVisible == false && InvestigateAddinConflictsVisible == false;

        public bool ChecksVisible => ChecksViewModels.Count > 0;
        public bool SystemInfoVisible => _applicationCollection.Count > 0;
        /// <summary>
        /// Raises no notification itself; callers follow it with NotifyAllPropertiesChanged.
        /// </summary>
        public bool InvestigateAddinConflictsVisible { get; set; }

        public MainViewModel()
        {
            _logger = new UILogger(_logs);
            // Every change to the list raises a change for Logs, so the displayed text follows new
            // messages.
            _logs.CollectionChanged += (_, __) => NotifyPropertyChanged(nameof(Logs));
        }

        void ReactivateLorviLin()
        {
            // Without elevation nothing is reset in this instance; the elevated copy starts with
            // no arguments and opens the window again, so the user repeats the action there.
            if (CurrentProcess.ProcessIsRunningAsAdmin() == false)
            {
                Context.RestartAsAdminIfNotAdmin("Administrator rights are required to reactivate LorviLin.\nThe application will restart now.", WindowTitle);
                return;
            }
            UserDialog.ShowMessageBox(BuildReactivateResultMessage(LorviLinReactivation.ResetKeys(GetLorviLinRegistryKeys())), WindowTitle);
        }

        private IEnumerable<LorviLin.Common.SystemInformation.VSTOKeys.RegistryKey> GetLorviLinRegistryKeys()
        {
            // Keeps, across all Office applications, only the keys for which IsLorviLinKey returns
            // true.
            return OfficeAddinsViewModel.AllAddins.Where(key => key.IsLorviLinKey());
        }

        void DeactivateLorviLin()
        {
            if (CurrentProcess.ProcessIsRunningAsAdmin() == false)
            {
                Context.RestartAsAdminIfNotAdmin("Administrator rights are required to deactivate LorviLin.\nThe application will restart now.", WindowTitle);
                return;
            }
            // Uses the same elevation gate and key selection as ReactivateLorviLin, applying
            // DeactivateKeys instead.
            UserDialog.ShowMessageBox(BuildDeactivateResultMessage(LorviLinDeactivation.DeactivateKeys(GetLorviLinRegistryKeys())), WindowTitle);
        }

        static void RestartUsingAdminRights()
        {
            ElevatedRunLauncher.RunElevated((App)System.Windows.Application.Current);
        }

        static string BuildReactivateResultMessage(List<string> resetKeys)
        {
            // An empty list gives the all-correct text; the entries "A" and "B" give the header
            // line, then " A" with a leading space, then "B".
            if (resetKeys.Any() == false)
                return "All keys are correct. You can open an Office application, LorviLin should now be loaded at startup.";

            return "The following keys were fixed:\n " + string.Join("\n", resetKeys);
        }

        static string BuildDeactivateResultMessage(List<string> resetKeys)
        {
            if (resetKeys.Any() == false)
                return "All keys are correct. LorviLin should already be disabled.";

            return "The following keys were fixed:\n " + string.Join("\n", resetKeys);
        }

        void CheckForIssues()
        {
            // Clearing first hides the other sections, so only the check list is shown afterwards.
            ClearAll();

            // Each CheckViewModel runs its check during construction, so these checks execute
            // synchronously in this order. A checker deriving from FixableCheckBase binds to the
            // more specific constructor and gets a Fix command.
            ChecksViewModels.Add(new CheckViewModel(new LorviLinInstallChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new InstallFolderPermissionsChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new PrerequisitesChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new OfficeChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new SharedFolderAccessChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new BitsServiceStartableChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new BitsJobsNumberChecker(_logger)));

            NotifyAllPropertiesChanged();
        }

        void GatherSystemInformation()
        {
            ClearAll();

            var applicationCollection = new ApplicationInformationCollection();
            // The field is replaced rather than filled, so the old collection is dropped and
            // SystemInfosCollection picks up the new one when notified.
            _applicationCollection = applicationCollection.GatherSystemInformation();

            try
            {
                // A failure while reading the license is only logged, so the application
                // information is still shown; a null result keeps the previous _license.
                var license = LicenseInRegistry.Load();
                if (license != null)
                {
                    _license = new LicenseInformation(license);
                }
            }
            catch (Exception e)
            {
                _logger.Log(e.Message);
            }

            NotifyAllPropertiesChanged();
        }

        void InvestigateAddinConflicts()
        {
            ClearAll();
            InvestigateAddinConflictsVisible = true;
            NotifyAllPropertiesChanged();
        }

        private void InstallReactivationService()
        {
            _logger.Log("Starting InstallReactivationService...");
            Context.RestartAsAdminIfNotAdmin("Administrator rights are required to install LorviLin reactivation service.\nThe application will restart now.", WindowTitle);
            // Any exception from the installation is shown in an error box and logged, so the
            // command does not throw to the UI.
            try
            {
                var result = LorviLinReactivation.InstallReactivationService(_logger);
                _logger.Log("Install reactivation Service terminated with result: " + result);
                var (message, messageBoxIcon) = ComputeInstallResultMessageAndIcon(result);
                UserDialog.ShowMessageBox(message, WindowTitle, MessageBoxButtons.OK, messageBoxIcon);
            }
            catch (Exception e)
            {
                var message = "Install reactivation service failed with the following exception: " + e.Message;
                UserDialog.ShowMessageBox(message, WindowTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                _logger.Log(message);
            }
            // The trailing newline separates this run's messages from later ones in the log text.
            _logger.Log("Ending InstallReactivationService." + Environment.NewLine);
        }
        
        private static void SendToSupport()
        {
            MailSender.SendLogToSupport("");
        }

        void TestEndpoint()
        {
            ClearAll();

            ChecksViewModels.Add(new CheckViewModel(new LicensingChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new AutoUpdateChecker(_logger)));
            ChecksViewModels.Add(new CheckViewModel(new SendStatsChecker(_logger)));

            NotifyAllPropertiesChanged();
        }

        void ClearAll()
        {
            // The logs and _license are kept, so messages accumulate across commands.
            _applicationCollection.Clear();
            ChecksViewModels.Clear();
            InvestigateAddinConflictsVisible = false;
        }

        /// <summary>
        /// Returns a tuple that the caller deconstructs into text and icon in one step. For
        /// example, AlreadyRunning gives "Service is already running." with an information icon; a
        /// result value without a case throws InvalidEnumArgumentException, so each new value needs
        /// its own case here.
        /// </summary>
        private static (string message, MessageBoxIcon icon) ComputeInstallResultMessageAndIcon(LorviLinReactivation.InstallReactivationServiceResult result)
        {
            string message;
            MessageBoxIcon messageBoxIcon;
            switch (result)
            {
                // Only the missing executable is shown as an error; every other listed result is
                // informational.
                case LorviLinReactivation.InstallReactivationServiceResult.ServiceExeNotFound:
                    message = "Could not find LorviLinMonitoring.exe";
                    messageBoxIcon = MessageBoxIcon.Error;
                    break;

                case LorviLinReactivation.InstallReactivationServiceResult.InstalledAndStarted:
                    message = "Service has been installed and started.";
                    messageBoxIcon = MessageBoxIcon.Information;
                    break;
                case LorviLinReactivation.InstallReactivationServiceResult.ReInstalled:
                    message = "Service has been successfully reinstalled.";
                    messageBoxIcon = MessageBoxIcon.Information;
                    break;
                case LorviLinReactivation.InstallReactivationServiceResult.AlreadyRunning:
                    message = "Service is already running.";
                    messageBoxIcon = MessageBoxIcon.Information;
                    break;
                case LorviLinReactivation.InstallReactivationServiceResult.Started:
                    message = "Service was successfully started";
                    messageBoxIcon = MessageBoxIcon.Information;
                    break;
                default:
                    throw new InvalidEnumArgumentException(result.ToString());
            }

            return (message, messageBoxIcon);
        }
    }
}
