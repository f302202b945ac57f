using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;
using Support.Checks;
using Support.UI.ViewModels;

namespace LorviLin.Tests.SupportTool
{
    // A registry of the test's own. Mono keeps where the registry lies in statics of each
    // application domain, read when the domain first touches the registry: the code under test runs
    // in a domain of its own, through InDomain, which points those statics at the test's folder.
    internal sealed class MachineRegistry : IDisposable
    {
        public readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "support-" + Guid.NewGuid().ToString("N"))).FullName;
        public readonly InRegistryDomain InDomain;
        readonly AppDomain _domain;

        public MachineRegistry()
        {
            _domain = AppDomain.CreateDomain(Folder, null, AppDomain.CurrentDomain.SetupInformation);
            InDomain = (InRegistryDomain)_domain.CreateInstanceAndUnwrap(typeof(InRegistryDomain).Assembly.FullName, typeof(InRegistryDomain).FullName);
            InDomain.KeepRegistryIn(Path.Combine(Folder, "registry"));
        }

        public void Dispose()
        {
            AppDomain.Unload(_domain);
            Directory.Delete(Folder, true);
        }
    }

    public sealed class InRegistryDomain : MarshalByRefObject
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
            using (var key = (hive == Registry.Users.Name ? Registry.Users : Registry.LocalMachine).CreateSubKey(path))
                key.SetValue(name, value);
        }

        public CheckResult Check(Type check)
        {
            return ((CheckBase)Activator.CreateInstance(check, new object[] { null })).Check();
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
