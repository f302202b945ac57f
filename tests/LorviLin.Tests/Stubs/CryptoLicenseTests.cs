using System;
using LogicNP.CryptoLicensing;
using Microsoft.Win32;
using Xunit;

namespace LorviLin.Tests.Stubs
{
    // The engine's licence gate (Tools/Licensing) grants only on Status = Valid (or 16 within its
    // grace period, 524288 in debug) and on features present: the licence library's stand-in must
    // refuse every code, stored and loaded as the engine does it.
    public class CryptoLicenseTests
    {
        [Fact]
        public void AStoredLicenceCodeLoadsButIsRefused()
        {
            var path = @"Software\LorviLinTests\" + Guid.NewGuid().ToString("N");
            try
            {
                var stored = new CryptoLicense(LicenseStorageMode.ToRegistry, "validation key")
                {
                    RegistryStoragePath = @"HKCU\" + path + "@License",
                    LicenseCode = "AAAA-BBBB-CCCC-DDDD",
                };
                stored.Save();

                var license = new CryptoLicense(LicenseStorageMode.ToRegistry, "validation key") { RegistryStoragePath = stored.RegistryStoragePath };
                Assert.True(license.Load());
                Assert.Equal("AAAA-BBBB-CCCC-DDDD", license.LicenseCode);

                Assert.False(license.ValidateSignature());
                Assert.NotEqual(LicenseStatus.Valid, license.Status);
                Assert.NotEqual((LicenseStatus)16, license.Status);
                Assert.NotEqual((LicenseStatus)524288, license.Status);
                for (var feature = 0; feature < 64; feature++)
                    Assert.False(license.IsFeaturePresentEx(feature));
                Assert.False(license.HasDateExpires);
                Assert.False(license.HasUserData);
                Assert.False(license.IsMachineCodeValid());
            }
            finally
            {
                Registry.CurrentUser.DeleteSubKeyTree(path, false);
            }
        }
    }
}
