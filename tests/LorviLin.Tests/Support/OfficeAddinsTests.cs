using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // "Investigate add-in conflicts" lists the Office add-ins of the users and of the machine, by
    // application, with how Office loads each.
    public class OfficeAddinsTests
    {
        [Fact]
        public void TheAddInsOfUsersAndMachineAreListedByApplication()
        {
            using (var domain = new IsolatedDomain())
            {
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Excel\Addins\Other.Excel", "FriendlyName", "Other");
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Excel\Addins\Other.Excel", "LoadBehavior", 3);
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Word\Addins\Jalbera.LorviLin.Word", "FriendlyName", "LorviLin");
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Word\Addins\Jalbera.LorviLin.Word", "LoadBehavior", 2);

                Assert.Equal(new[] { "Excel Other Loaded_LoadAtStartup", "Word LorviLin Unloaded_LoadAtStartup" }, domain.InDomain.OfficeAddins());
            }
        }

        // "Deactivate LorviLin" leaves LorviLin unloaded at startup and the other add-ins as they are.
        [Fact]
        public void DeactivationUnloadsLorviLinOnly()
        {
            using (var domain = new IsolatedDomain())
            {
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\Excel\Addins\Other.Excel", "LoadBehavior", 3);
                domain.InDomain.SetValue("HKEY_USERS", @"S-1-5-21-1001\SOFTWARE\Microsoft\Office\PowerPoint\Addins\Jalbera.LorviLin.PowerPoint", "LoadBehavior", 3);

                Assert.Single(domain.InDomain.DeactivateLorviLin());
                Assert.Empty(domain.InDomain.DeactivateLorviLin());
                Assert.Equal(new[] { "Excel  Loaded_LoadAtStartup", "PowerPoint  Unloaded_LoadAtStartup" }, domain.InDomain.OfficeAddins());
            }
        }
    }
}
