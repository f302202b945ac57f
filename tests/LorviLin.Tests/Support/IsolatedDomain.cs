using System;
using System.IO;
using System.Linq;
using System.Reflection;
using LorviLin.Common.AzureSync;
using LorviLin.Common.Config;
using Microsoft.Win32;
using Support.Checks;
using Support.UI.ViewModels;

namespace LorviLin.Tests.SupportTool
{
    // The code under test runs in an application domain of its own, through InDomain: the settings
    // it is given there stay there, and so does the registry. Mono keeps where the registry lies in
    // statics of each domain, read when the domain first touches the registry; InDomain points
    // them at the test's folder.
    internal sealed class IsolatedDomain : IDisposable
    {
        public readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "support-" + Guid.NewGuid().ToString("N"))).FullName;
        public readonly InIsolatedDomain InDomain;

        public IsolatedDomain()
        {
            var domain = AppDomain.CreateDomain(Folder, null, AppDomain.CurrentDomain.SetupInformation);
            InDomain = (InIsolatedDomain)domain.CreateInstanceAndUnwrap(typeof(InIsolatedDomain).Assembly.FullName, typeof(InIsolatedDomain).FullName);
            InDomain.KeepRegistryIn(Path.Combine(Folder, "registry"));
        }

        // LorviLin installed for the user as the installer leaves it: the add-in's manifest names the
        // binaries folder, which holds the engine, and the install folder above it holds the
        // client's ApplicationSettings.bin.
        public void InstallAddIn()
        {
            var binaries = Directory.CreateDirectory(Path.Combine(Folder, "LorviLin", "Binaries")).FullName;
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ApplicationSettings.bin"), Path.Combine(Folder, "LorviLin", "ApplicationSettings.bin"));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Jalbera.LorviLin.Engine.dll"), Path.Combine(binaries, "Jalbera.LorviLin.Engine.dll"));
            InDomain.SetValue(Registry.CurrentUser.Name, @"Software\Microsoft\Office\Excel\Addins\Jalbera.LorviLin.Excel", "Manifest", binaries + "/Jalbera.LorviLin.Excel.vsto|vstolocal");
        }

        // The domain is left to the end of the run: unloading domains can crash Mono's test host.
        public void Dispose()
        {
            Directory.Delete(Folder, true);
        }
    }

    public sealed class InIsolatedDomain : MarshalByRefObject
    {
        // HKEY_CURRENT_USER in folder/user, HKEY_LOCAL_MACHINE and HKEY_USERS in folder/machine.
        public void KeepRegistryIn(string folder)
        {
            var stores = typeof(Registry).Assembly.GetType("Microsoft.Win32.KeyHandler");
            stores.GetField("user_store", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, Path.Combine(folder, "user"));
            stores.GetField("machine_store", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, Path.Combine(folder, "machine"));
        }

        public void SetValue(string hive, string path, string name, object value)
        {
            using (var key = (hive == Registry.Users.Name ? Registry.Users : hive == Registry.CurrentUser.Name ? Registry.CurrentUser : Registry.LocalMachine).CreateSubKey(path))
                key.SetValue(name, value);
        }

        public CheckResult Check(Type check)
        {
            return ((CheckBase)Activator.CreateInstance(check, new object[] { null })).Check();
        }

        // A check that Support keeps to itself, by its name under Support.Checks.
        public CheckResult Check(string check)
        {
            return Check(typeof(CheckBase).Assembly.GetType("Support.Checks." + check, true));
        }

        // "Test endpoints": the licensing, auto-update and stats checks, against the Local target.
        public CheckResult[] CheckEndpoints()
        {
            EndPoints.TargetEnvironment = TargetEnvironment.Local;
            return new[] { "LicensingChecker", "AutoUpdateChecker", "SendStatsChecker" }.Select(check => Check("Endpoints." + check)).ToArray();
        }

        // "Deactivate LorviLin": the keys of LorviLin among the Office add-ins, as the main window
        // finds them, set to stay unloaded; returns the keys changed.
        public string[] DeactivateLorviLin()
        {
            var lorviLinKeys = OfficeAddinsViewModel.Create().AllAddins.Where(key => key.IsLorviLinKey());
            var deactivation = typeof(CheckBase).Assembly.GetType("Support.Reactivation.LorviLinDeactivation", true);
            return ((System.Collections.Generic.List<string>)deactivation.GetMethod("DeactivateKeys").Invoke(null, new object[] { lorviLinKeys })).ToArray();
        }

        // The console mode's synchronization (-s -d -l -k), against the storage emulator that the
        // Local target points at.
        public void Synchronize(string storageName, string distantLibraryName, string key, string localLibrary)
        {
            EndPoints.TargetEnvironment = TargetEnvironment.Local;
            new Synchronizer(Connected(storageName, distantLibraryName, key), new DirectoryInfo(localLibrary)).Synchronize();
        }

        public void GenerateDistantIndex(string storageName, string distantLibraryName, string key)
        {
            EndPoints.TargetEnvironment = TargetEnvironment.Local;
            Connected(storageName, distantLibraryName, key).GenerateDistantIndex();
        }

        static IndexedBlobContainerWrapper Connected(string storageName, string distantLibraryName, string key)
        {
            var container = new IndexedBlobContainerWrapper(storageName, distantLibraryName);
            if (!container.Connect(key))
                throw new InvalidOperationException("Not connected to " + container.ContainerPath);
            return container;
        }

        // "Investigate add-in conflicts": the add-ins of each Office application.
        public string[] OfficeAddins()
        {
            var addins = OfficeAddinsViewModel.Create();
            return addins.ExcelAddins.Select(key => "Excel " + key.AddinFriendlyName + " " + key.LoadBehaviorName)
                .Concat(addins.PowerpointAddins.Select(key => "PowerPoint " + key.AddinFriendlyName + " " + key.LoadBehaviorName))
                .Concat(addins.WordAddins.Select(key => "Word " + key.AddinFriendlyName + " " + key.LoadBehaviorName))
                .ToArray();
        }
    }
}
