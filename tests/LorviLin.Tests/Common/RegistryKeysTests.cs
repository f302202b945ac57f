using System;
using System.Linq;
using LorviLin.Common.Enums;
using LorviLin.Common.SystemInformation.VSTOKeys;
using Microsoft.Win32;
using Xunit;

namespace LorviLin.Tests.Common
{
    /// <summary>
    /// Works on a user hive of its own under HKEY_USERS (Mono keeps it under /etc/mono/registry), so
    /// that no other key is touched.
    /// </summary>
    public class RegistryKeysTests : IDisposable
    {
        private readonly string _userHive = "S-1-5-21-LorviLinTests-" + Guid.NewGuid().ToString("N");
        private string AddinKeyPath => _userHive + @"\SOFTWARE\Microsoft\Office\Word\Addins\Jalbera.LorviLin.Word";

        public void Dispose()
        {
            Registry.Users.DeleteSubKeyTree(_userHive, false);
        }

        [Fact]
        public void TheAddinKeyOfAUserIsFoundAndSwitchedOnAndOff()
        {
            using (var key = Registry.Users.CreateSubKey(AddinKeyPath))
            {
                key.SetValue(Constants.LoadBehavior, (int)LoadBehavior.Unloaded_LoadAtStartup);
            }

            var found = LorviLinRegistryKeysFinder.FindAllLorviLinRegistryKeys().Single(k => k.FullPath.IndexOf(_userHive, StringComparison.OrdinalIgnoreCase) >= 0);

            Assert.True(found.IsLorviLinKey());
            Assert.NotEqual("", found.FixKeyIfNeeded());
            Assert.Equal("", found.FixKeyIfNeeded());
            found.SetLoadBehaviorFromRegistry();
            Assert.Equal(LoadBehavior.Loaded_LoadAtStartup, found.LoadBehavior);
            found.DeactivateKeyIfNeeded();
            Assert.Equal((int)LoadBehavior.Unloaded_LoadAtStartup, Registry.Users.OpenSubKey(AddinKeyPath).GetValue(Constants.LoadBehavior));
        }
    }
}
