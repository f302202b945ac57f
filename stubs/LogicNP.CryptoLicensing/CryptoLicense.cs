// Stand-in for LogicNP.CryptoLicensing, the licence library the engine (002) validates its licence
// with. It is not served by any registry. This stand-in always refuses: it holds no validation
// algorithm, so no licence code validates, Status is never Valid, no feature is present, and a
// licence carries no expiry date, no user data and no machine code. Only storing the code where
// the caller says (the registry path "HIVE\key@value") is real, so a stored code loads and is
// refused like any other.
using System;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace LogicNP.CryptoLicensing
{
    /// <summary>Where a licence code is kept between runs.</summary>
    public enum LicenseStorageMode
    {
        ToRegistry = 1,
    }

    /// <summary>Status of a licence. Only Valid (0) grants anything; this stand-in never reports it.</summary>
    [Flags]
    public enum LicenseStatus
    {
        Valid = 0,
        InvalidSignature = 1,
        EvaluationExpired = 4,
        CumulativeRunTimeExceeded = 8,
        Expired = 16,
    }

    public class CryptoLicense
    {
        private readonly LicenseStorageMode _storageMode;

        public CryptoLicense(LicenseStorageMode storageMode, string validationKey)
        {
            _storageMode = storageMode;
        }

        /// <summary>"HKCU\Software\...@ValueName" (or HKLM): the key and value the code is kept in.</summary>
        public string RegistryStoragePath { get; set; }

        public string LicenseCode { get; set; }

        /// <summary>Never Valid: no signature validates without the library's own algorithm.</summary>
        public virtual LicenseStatus Status => LicenseStatus.InvalidSignature;

        public bool ValidateSignature() => false;

        public bool IsFeaturePresentEx(int featureNumber) => false;

        public bool HasDateExpires => false;

        public DateTime DateExpires => DateTime.MinValue;

        public bool HasUserData => false;

        public string UserData => null;

        /// <summary>The machine code a licence was bound to: none, as no licence is decoded.</summary>
        public byte[] MachineCode => new byte[0];

        public virtual bool IsMachineCodeValid() => false;

        /// <summary>A code that identifies this machine, for a licence request.</summary>
        public string GetLocalMachineCodeAsString()
        {
            using (var sha = SHA256.Create())
            {
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName)));
            }
        }

        /// <summary>Loads the stored code; True when one is there (valid or not).</summary>
        public bool Load()
        {
            using (var key = OpenStorageKey(false, out var valueName))
            {
                LicenseCode = key?.GetValue(valueName) as string;
            }
            return !string.IsNullOrEmpty(LicenseCode);
        }

        public void Save()
        {
            using (var key = OpenStorageKey(true, out var valueName))
            {
                key.SetValue(valueName, LicenseCode ?? string.Empty);
            }
        }

        private RegistryKey OpenStorageKey(bool writable, out string valueName)
        {
            if (_storageMode != LicenseStorageMode.ToRegistry || string.IsNullOrEmpty(RegistryStoragePath))
                throw new InvalidOperationException("No registry storage path is set.");
            var at = RegistryStoragePath.LastIndexOf('@');
            valueName = at < 0 ? string.Empty : RegistryStoragePath.Substring(at + 1);
            var path = at < 0 ? RegistryStoragePath : RegistryStoragePath.Substring(0, at);
            var slash = path.IndexOf('\\');
            var hiveName = slash < 0 ? path : path.Substring(0, slash);
            var subKey = slash < 0 ? string.Empty : path.Substring(slash + 1);
            RegistryKey hive;
            switch (hiveName.ToUpperInvariant())
            {
                case "HKCU": case "HKEY_CURRENT_USER": hive = Registry.CurrentUser; break;
                case "HKLM": case "HKEY_LOCAL_MACHINE": hive = Registry.LocalMachine; break;
                default: throw new ArgumentException("Unknown registry hive: " + hiveName);
            }
            return writable ? hive.CreateSubKey(subKey) : hive.OpenSubKey(subKey);
        }
    }
}
