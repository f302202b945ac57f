using System.IO;
using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // Support.exe's start: "-h" resets the add-in's keys silently, "-r" (console mode) resets them
    // and lists them, "-i" installs the reactivation service. Office disables an add-in by lowering LoadBehavior; 3 loads it at startup.
    public class ConsoleModeTests
    {
        const string UserExcelAddIn = @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Excel\Addins\Jalbera.LorviLin.Excel";
        const string MachineWordAddIn = @"SOFTWARE\Microsoft\Office\Word\Addins\Jalbera.LorviLin.Word";

        [Fact]
        public void DashHSilentlyLoadsTheAddInAtStartupAgain()
        {
            using (var support = new SupportProcess())
            {
                support.SetLoadBehavior("Users", UserExcelAddIn, 2);
                support.SetLoadBehavior("LocalMachine", MachineWordAddIn, 0);

                Assert.Equal("", support.Run("-h"));

                Assert.Equal(3, support.GetLoadBehavior("Users", UserExcelAddIn));
                Assert.Equal(3, support.GetLoadBehavior("LocalMachine", MachineWordAddIn));
            }
        }

        // CI runs as root, which mono counts as an administrator: no elevation is offered.
        [Fact]
        public void DashRResetsTheKeysAndListsThemOnce()
        {
            using (var support = new SupportProcess())
            {
                support.SetLoadBehavior("LocalMachine", MachineWordAddIn, 2);

                var output = support.Run("-r", "--silent");
                Assert.Contains("The following keys were fixed", output);
                Assert.Contains("jalbera.lorvilin.word", output.ToLowerInvariant());
                Assert.Equal(3, support.GetLoadBehavior("LocalMachine", MachineWordAddIn));

                Assert.Contains("No key was fixed", support.Run("-r", "--silent"));
            }
        }

        // "-i" installs DalmeLor.exe from LorviLinService, beside the install folder.
        [Fact]
        public void DashIReportsAnInstallWithoutItsService()
        {
            using (var support = new SupportProcess())
            {
                support.SetManifest(Directory.CreateDirectory(Path.Combine(support.Root, "LorviLin", "Binaries")).FullName);

                Assert.Contains("Install reactivation Service terminated with result: ServiceExeNotFound", support.Run("-i", "--silent"));
            }
        }
    }
}
