using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using global::DalmeLor;
using Microsoft.Win32;
using Xunit;

namespace LorviLin.Tests.DalmeLor
{
    /// <summary>
    /// Runs on Mono's registry, in a test folder. Mono reads where it keeps HKEY_LOCAL_MACHINE and
    /// HKEY_USERS (MONO_REGISTRY_PATH) once per application domain, when it first touches the
    /// registry: the test's keys are made and read in a domain of their own.
    /// </summary>
    public class DalmeLorServiceTests : IDisposable
    {
        private const string AddIns = @"SOFTWARE\Microsoft\Office\{0}\Addins\Jalbera.LorviLin.{0}";
        private const string Office16 = @"SOFTWARE\Microsoft\Office\16.0\";
        private readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "dalmelor-" + Guid.NewGuid().ToString("N"))).FullName;
        private readonly AppDomain _registryDomain;

        public DalmeLorServiceTests()
        {
            var machineStore = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH");
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", RegistryFolder);
            try
            {
                _registryDomain = AppDomain.CreateDomain(_folder, null, AppDomain.CurrentDomain.SetupInformation);
                _registryDomain.DoCallBack(() => Registry.Users.GetSubKeyNames());
            }
            finally
            {
                Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", machineStore);
            }
        }

        private string RegistryFolder => Path.Combine(_folder, "registry");

        private string EventLogFolder => Path.Combine(_folder, "eventlog");

        [Fact]
        public void ServiceStartedWithMonoServicePutsBackTheAddInKeys()
        {
            _registryDomain.DoCallBack(() =>
            {
                SetLoadBehavior(Registry.Users, @"S-1-5-21-7\" + string.Format(AddIns, "Excel"), 0);
                SetLoadBehavior(Registry.Users, @"S-1-5-21-7\" + string.Format(AddIns, "Word"), 2);
                SetLoadBehavior(Registry.LocalMachine, string.Format(AddIns, "PowerPoint"), 0);
                foreach (var application in new[] { "Excel", "PowerPoint", "Word" })
                {
                    Registry.Users.CreateSubKey(@"S-1-5-21-7\" + Office16 + application).Close();
                }
                using (var disabledItems = Registry.Users.CreateSubKey(@"S-1-5-21-7\" + Office16 + @"Word\Resiliency\DisabledItems"))
                {
                    disabledItems.SetValue("6F2A1B", Encoding.Unicode.GetBytes(@"C:\LorviLin\Jalbera.LorviLin.Word.vsto"), RegistryValueKind.Binary);
                    disabledItems.SetValue("3C9D0E", Encoding.Unicode.GetBytes(@"C:\Other\Other.Word.vsto"), RegistryValueKind.Binary);
                }
            });

            var start = new ProcessStartInfo("mono-service", $"--debug -l:\"{Path.Combine(_folder, "lock")}\" \"{typeof(global::DalmeLor.DalmeLor).Assembly.Location}\"")
            {
                UseShellExecute = false
            };
            start.EnvironmentVariables["HOME"] = _folder;
            start.EnvironmentVariables["MONO_REGISTRY_PATH"] = RegistryFolder;
            start.EnvironmentVariables["MONO_EVENTLOG_TYPE"] = "local:" + EventLogFolder;
            using (var service = Process.Start(start))
            {
                try
                {
                    WaitForEventLogEntry("Service started");
                }
                finally
                {
                    Process.Start("kill", service.Id.ToString()).WaitForExit();
                    service.WaitForExit(30000);
                }
            }
            WaitForEventLogEntry("Service stopped");

            _registryDomain.DoCallBack(() =>
            {
                AppDomain.CurrentDomain.SetData("keys", new[]
                {
                    GetLoadBehavior(Registry.Users, @"S-1-5-21-7\" + string.Format(AddIns, "Excel")),
                    GetLoadBehavior(Registry.Users, @"S-1-5-21-7\" + string.Format(AddIns, "Word")),
                    GetLoadBehavior(Registry.LocalMachine, string.Format(AddIns, "PowerPoint")),
                    string.Join(",", Registry.Users.OpenSubKey(@"S-1-5-21-7\" + Office16 + @"Word\Resiliency\DisabledItems").GetValueNames())
                });
            });
            Assert.Equal(new[] { "3", "2", "3", "3C9D0E" }, (string[])_registryDomain.GetData("keys"));
        }

        [Fact]
        public void UserLoggedOnAfterTheStartGetsTheirKeysPutBackAndTheOthersKeepTheirMonitor()
        {
            _registryDomain.DoCallBack(() =>
            {
                var logger = new ListLogger();
                var registryMonitors = new RegistryMonitors(logger);
                SetLoadBehavior(Registry.Users, @"S-1-5-21-7\" + string.Format(AddIns, "Excel"), 3);
                registryMonitors.TryStartWatch();
                SetLoadBehavior(Registry.Users, @"S-1-5-21-8\" + string.Format(AddIns, "Excel"), 0);
                registryMonitors.UpdateUserMonitors();
                registryMonitors.StopWatch();
                AppDomain.CurrentDomain.SetData("result", new[]
                {
                    GetLoadBehavior(Registry.Users, @"S-1-5-21-8\" + string.Format(AddIns, "Excel")),
                    logger.Entries.Count(entry => entry.StartsWith("Monitoring HKEY_USERS")).ToString()
                });
            });
            Assert.Equal(new[] { "3", "2" }, (string[])_registryDomain.GetData("result"));
        }

        private class ListLogger : ILogger
        {
            public List<string> Entries { get; } = new List<string>();

            public void Log(string message, EventLogEntryType type = EventLogEntryType.Information)
            {
                Entries.Add(message);
            }
        }

        private static void SetLoadBehavior(RegistryKey hive, string path, int loadBehavior)
        {
            using (var key = hive.CreateSubKey(path))
            {
                key.SetValue("LoadBehavior", loadBehavior);
            }
        }

        private static string GetLoadBehavior(RegistryKey hive, string path)
        {
            using (var key = hive.OpenSubKey(path))
            {
                return key.GetValue("LoadBehavior").ToString();
            }
        }

        private void WaitForEventLogEntry(string message)
        {
            for (var tries = 0; tries < 300; tries++)
            {
                var entries = Directory.Exists(EventLogFolder) ? Directory.GetFiles(EventLogFolder, "*.log", SearchOption.AllDirectories) : new string[0];
                if (entries.Any(entry => File.ReadAllText(entry).Contains(message)))
                {
                    return;
                }
                Thread.Sleep(100);
            }
            throw new TimeoutException($"The service logged no \"{message}\"");
        }

        public void Dispose()
        {
            AppDomain.Unload(_registryDomain);
            Directory.Delete(_folder, true);
        }
    }
}
