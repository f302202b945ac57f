using System;
using System.CodeDom.Compiler;
using System.IO;
using Microsoft.CSharp;
using Microsoft.Win32;
using Support.Checks;
using Support.Checks.InstallFolderPermissions;
using Support.Checks.LorviLinInstallChecker;
using Support.Checks.OfficeVersion;
using Support.Checks.Prerequisites;
using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // The checks of "Check for issues", each on a case that has the issue and one that has not.
    // They read HKEY_LOCAL_MACHINE, which Mono keeps where MONO_REGISTRY_PATH says when an
    // application domain first touches the registry: they run in a domain of their own.
    public class ChecksTests : IDisposable
    {
        readonly string _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "checks-" + Guid.NewGuid().ToString("N"))).FullName;
        readonly AppDomain _domain;
        readonly MachineRegistry _machine;

        public ChecksTests()
        {
            var machineStore = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH");
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(_folder, "registry"));
            try
            {
                _domain = AppDomain.CreateDomain(_folder, null, AppDomain.CurrentDomain.SetupInformation);
                _machine = (MachineRegistry)_domain.CreateInstanceAndUnwrap(typeof(MachineRegistry).Assembly.FullName, typeof(MachineRegistry).FullName);
                _machine.SetValue(@"SOFTWARE\LorviLinTests", "Created", 1);
            }
            finally
            {
                Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", machineStore);
            }
        }

        [Fact]
        public void LorviLinIsInstalledOnceInAFolderItCanWrite()
        {
            Assert.Equal(CheckResult.HasIssue, _machine.Check(typeof(LorviLinInstallChecker)));
            Assert.Equal(CheckResult.HasIssue, _machine.Check(typeof(InstallFolderPermissionsChecker)));

            var binaries = Directory.CreateDirectory(Path.Combine(_folder, "LorviLin", "Binaries")).FullName;
            _machine.SetValue(@"SOFTWARE\Microsoft\Office\Excel\Addins\Jalbera.LorviLin.Excel", "Manifest", binaries + "/Jalbera.LorviLin.Excel.vsto|vstolocal");

            Assert.Equal(CheckResult.NoIssue, _machine.Check(typeof(LorviLinInstallChecker)));
            Assert.Equal(CheckResult.NoIssue, _machine.Check(typeof(InstallFolderPermissionsChecker)));
        }

        [Fact]
        public void PrerequisitesAreDotNet45AndVsto10()
        {
            Assert.Equal(CheckResult.HasIssue, _machine.Check(typeof(PrerequisitesChecker)));

            _machine.SetValue(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Release", 528040);
            _machine.SetValue(@"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R", "Version", "10.0.60910");
            _machine.SetValue(@"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R", "VSTORFeature_CLR40", 1);

            Assert.Equal(CheckResult.NoIssue, _machine.Check(typeof(PrerequisitesChecker)));
        }

        // Office's version is the file version of its EXCEL.EXE, found through its install root.
        [Fact]
        public void OfficeMustBeRecentEnoughForLorviLin()
        {
            _machine.SetValue(@"SOFTWARE\Microsoft\Office\16.0\Excel\InstallRoot", "Path", Excel("11.0.8173.0"));
            Assert.Equal(CheckResult.HasIssue, _machine.Check(typeof(OfficeChecker)));

            _machine.SetValue(@"SOFTWARE\Microsoft\Office\16.0\Excel\InstallRoot", "Path", Excel("16.0.4266.1001"));
            Assert.Equal(CheckResult.NoIssue, _machine.Check(typeof(OfficeChecker)));
        }

        string Excel(string fileVersion)
        {
            var folder = Directory.CreateDirectory(Path.Combine(_folder, fileVersion)).FullName + "/";
            var built = new CSharpCodeProvider().CompileAssemblyFromSource(new CompilerParameters { OutputAssembly = folder + "EXCEL.EXE" },
                "[assembly: System.Reflection.AssemblyFileVersion(\"" + fileVersion + "\")]");
            Assert.False(built.Errors.HasErrors);
            return folder;
        }

        public void Dispose()
        {
            AppDomain.Unload(_domain);
            Directory.Delete(_folder, true);
        }
    }

    // Writes HKEY_LOCAL_MACHINE and runs the checks in the test's application domain.
    public sealed class MachineRegistry : MarshalByRefObject
    {
        public void SetValue(string path, string name, object value)
        {
            using (var key = Registry.LocalMachine.CreateSubKey(path))
                key.SetValue(name, value);
        }

        public CheckResult Check(Type check)
        {
            return ((CheckBase)Activator.CreateInstance(check, new object[] { null })).Check();
        }
    }
}
