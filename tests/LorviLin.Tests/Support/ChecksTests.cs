using System;
using System.CodeDom.Compiler;
using System.IO;
using Microsoft.CSharp;
using Newtonsoft.Json;
using Support.Checks;
using Support.Checks.InstallFolderPermissions;
using Support.Checks.LorviLinInstallChecker;
using Support.Checks.OfficeVersion;
using Support.Checks.Prerequisites;
using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // The checks of "Check for issues", each on a case that has the issue and one that has not,
    // in a registry of the test's own.
    public class ChecksTests : IDisposable
    {
        const string LocalMachine = "HKEY_LOCAL_MACHINE";
        readonly IsolatedDomain _domain = new IsolatedDomain();

        [Fact]
        public void LorviLinIsInstalledOnceInAFolderItCanWrite()
        {
            Assert.Equal(CheckResult.HasIssue, _domain.InDomain.Check(typeof(LorviLinInstallChecker)));
            Assert.Equal(CheckResult.HasIssue, _domain.InDomain.Check(typeof(InstallFolderPermissionsChecker)));

            var binaries = Directory.CreateDirectory(Path.Combine(_domain.Folder, "LorviLin", "Binaries")).FullName;
            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\Office\Excel\Addins\Jalbera.LorviLin.Excel", "Manifest", binaries + "/Jalbera.LorviLin.Excel.vsto|vstolocal");

            Assert.Equal(CheckResult.NoIssue, _domain.InDomain.Check(typeof(LorviLinInstallChecker)));
            Assert.Equal(CheckResult.NoIssue, _domain.InDomain.Check(typeof(InstallFolderPermissionsChecker)));
        }

        [Fact]
        public void PrerequisitesAreDotNet45AndVsto10()
        {
            Assert.Equal(CheckResult.HasIssue, _domain.InDomain.Check(typeof(PrerequisitesChecker)));

            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Release", 528040);
            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R", "Version", "10.0.60910");
            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R", "VSTORFeature_CLR40", 1);

            Assert.Equal(CheckResult.NoIssue, _domain.InDomain.Check(typeof(PrerequisitesChecker)));
        }

        // Office's version is the file version of its EXCEL.EXE, found through its install root.
        [Fact]
        public void OfficeMustBeRecentEnoughForLorviLin()
        {
            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\Office\16.0\Excel\InstallRoot", "Path", Excel("11.0.8173.0"));
            Assert.Equal(CheckResult.HasIssue, _domain.InDomain.Check(typeof(OfficeChecker)));

            _domain.InDomain.SetValue(LocalMachine, @"SOFTWARE\Microsoft\Office\16.0\Excel\InstallRoot", "Path", Excel("16.0.4266.1001"));
            Assert.Equal(CheckResult.NoIssue, _domain.InDomain.Check(typeof(OfficeChecker)));
        }

        // An unlicensed user needs to read the repository folder that the install's settings name.
        [Fact]
        public void TheRepositoryFolderMustBeThereToRead()
        {
            _domain.InstallAddIn();
            var repository = Path.Combine(_domain.Folder, "Repository");
            File.WriteAllText(Path.Combine(_domain.Folder, "LorviLin", "DefaultAccountSettings.json"), JsonConvert.SerializeObject(new { RepositoryPath = repository }));
            Assert.Equal(CheckResult.HasIssue, _domain.InDomain.Check("SharedFolderAccess.SharedFolderAccessChecker"));

            Directory.CreateDirectory(repository);
            Assert.Equal(CheckResult.NoIssue, _domain.InDomain.Check("SharedFolderAccess.SharedFolderAccessChecker"));
        }

        string Excel(string fileVersion)
        {
            var folder = Directory.CreateDirectory(Path.Combine(_domain.Folder, fileVersion)).FullName + "/";
            var built = new CSharpCodeProvider().CompileAssemblyFromSource(new CompilerParameters { OutputAssembly = folder + "EXCEL.EXE" },
                "[assembly: System.Reflection.AssemblyFileVersion(\"" + fileVersion + "\")]");
            Assert.False(built.Errors.HasErrors);
            return folder;
        }

        public void Dispose()
        {
            _domain.Dispose();
        }
    }
}
