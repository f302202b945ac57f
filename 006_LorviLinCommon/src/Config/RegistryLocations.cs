/*
 * Central access point for the application's registry settings and for the Office options it reads
 * or changes. Settings values are looked up first in the user hive, then in the machine hive,
 * through SharedRegistryLocations, and an empty value is treated as missing. Office option paths
 * are built under HKEY_CURRENT_USER from a version and an application name. Reads log where each
 * value came from, and absent settings come back as null.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using LorviLin.Common.Enums;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Config
{
    public struct RegistryLocations
    {
        /// <summary>
        /// These three paths are fixed to OfficeVersions.v2016, whatever version the other methods
        /// are given.
        /// </summary>
        private static readonly string ExcelDisplayCompatibilityModeKey = OfficeApplicationOptionsPath((int)OfficeVersions.v2016, "Excel");
        private static readonly string WordDisplayCompatibilityModeKey = OfficeApplicationOptionsPath((int)OfficeVersions.v2016, "Word");
        private static readonly string PowerpointDisplayCompatibilityModeKey = OfficeApplicationOptionsPath((int)OfficeVersions.v2016, "PowerPoint");
        private const string PathToConfigFolderRegistryValueName = "PathToConfigFolder";
        private const string OverridePointerModeValueName = "OverridePointerMode";
        private const string DisplayCompatibilityModeValueName = "RenderForMonitorDpi";
        private const string SetupVersionValueName = "SetupVersion";
        private const string DisplayVersionValueName = "DisplayVersion";
        private const string LangRegistryValueName = "LANG";
        private const string CultureRegistryValueName = "Culture";
        public const string PptAddInProgId = "Jalbera.LorviLin.PowerPoint";
        public const string XlsAddInProgId = "Jalbera.LorviLin.Excel";
        public const string WordAddInProgId = "Jalbera.LorviLin.Word";
        public const string LogConfigRessourceName = "LorviLin.Common.Logging.LogConfig.xml";
        private const string CommonSubPath = "Common";
        private const string DisableBootToOfficeStartSubkeyName = "DisableBootToOfficeStart";
        private const string IdentitySubPath = "Identity";
        private const string ActiveDirectoryUserSubkeyName = "ADUserName";
        private const string DesignIdeasPaneSubkeyName = "EnableSuggestionServiceUserSetting";

        /// <summary>
        /// Static field initializers run in textual order, so this dictionary must stay below the
        /// three key fields it reads; moved above them, it would hold null paths.
        /// </summary>
        private static readonly Dictionary<OfficeAppType, string> DisplayCompatibilityModeKeys = new Dictionary
            <OfficeAppType, string>
        {
            { OfficeAppType.Excel, ExcelDisplayCompatibilityModeKey },
            { OfficeAppType.Word, WordDisplayCompatibilityModeKey },
            { OfficeAppType.PowerPoint, PowerpointDisplayCompatibilityModeKey },
        };

        /// <summary>
        /// The display-mode methods below also write and compare these same 0 and 1 values against
        /// RenderForMonitorDpi.
        /// </summary>
        private const int BackstageIsEnabled = 0;
        private const int BackstageIsDisabled = 1;
        private const int BackstageDefaultValue = 0;

        public static string SettingsStorageKeyPath(bool getMachineKey = false, bool useRealAddinKey = false)
        {
            return SharedRegistryLocations.SettingsStorageKeyPath(getMachineKey, useRealAddinKey);
        }

        /// <summary>
        /// Unlike the other getters, this one reads with useRealAddinKey set to true.
        /// </summary>
        public static string GetManifestLocation()
        {
            return GetValueOfStorageSubKey("Manifest", true);
        }

        public static string GetPathToConfigFolder()
        {
            return GetValueOfStorageSubKey(PathToConfigFolderRegistryValueName);
        }

        public static string Language
        {
            get { return GetValueOfStorageSubKey(LangRegistryValueName); }
        }

        public static string Culture
        {
            get { return GetValueOfStorageSubKey(CultureRegistryValueName); }
            // Registry.SetValue creates the key if it does not exist yet.
            set { Registry.SetValue(SettingsStorageKeyPath(), CultureRegistryValueName, value); }
        }

        public static string GetSetupVersion()
        {
            return GetValueOfStorageSubKey(SetupVersionValueName);
        }

        public static string GetInstallVersionFromUninstallKey()
        {
            // The user hive wins over the machine x64 hive; an empty DisplayVersion counts as
            // missing and falls through to the next source.
            string verisonFromUserKey = SharedRegistryLocations.GetVersionFromCurrentUser(DisplayVersionValueName);
            if (!string.IsNullOrEmpty(verisonFromUserKey))
            {
                Log.Info($"DisplayVersion retrieved from user hive: {verisonFromUserKey}");
                return verisonFromUserKey;
            }

            string versionFromMachineKey =
                SharedRegistryLocations.GetVersionFromLocalMachineX64(DisplayVersionValueName);
            if (!string.IsNullOrEmpty(versionFromMachineKey))
            {
                Log.Info($"DisplayVersion retrieved from local machine x64 hive: {versionFromMachineKey}");
                return versionFromMachineKey;
            }

            //we should always be able to retrieve installedVersion by one of the 2 previous methods
            //if it's not the case then we will be dealing with locked installations
            Log.Error("Could not retrieve DisplayVersion");
            return null;
        }

        private static string OfficeApplicationOptionsPath(int version, string application)
        {
            return OfficeApplicationPath(version, application, "Options");
        }

        /// <summary>
        /// Example: version n, application "Excel" and subPath "Options" give
        /// HKEY_CURRENT_USER\Software\Microsoft\Office\n.0\Excel\Options. A null or empty subPath
        /// leaves no trailing separator.
        /// </summary>
        private static string OfficeApplicationPath(int version, string application, string subPath = null)
        {
            string subkey = string.IsNullOrEmpty(subPath) ? "" : $"\\{subPath}";
            return $"HKEY_CURRENT_USER\\Software\\Microsoft\\Office\\{version}.0\\{application}{subkey}";
        }

        /// <summary>
        /// Returns the first non-empty value from the user hive, then the machine hive, and logs
        /// which one answered. When neither has a value, it logs an error and returns null.
        /// </summary>
        private static string GetValueOfStorageSubKey(string name, bool useRealAddinKey = false)
        {
            string valueFromUserSubKey =
                SharedRegistryLocations.GetValueOfStorageSubKeyForUser(name, useRealAddinKey);
            if (!string.IsNullOrEmpty(valueFromUserSubKey))
            {
                Log.Info($"Retrieved value '{valueFromUserSubKey}' for '{name}' from user hive");
                return valueFromUserSubKey;
            }

            string valueFromMachineSubKey =
                SharedRegistryLocations.GetValueOfStorageSubKeyForMachine(name, useRealAddinKey);
            if (!string.IsNullOrEmpty(valueFromMachineSubKey))
            {
                Log.Info($"Retrieved value '{valueFromMachineSubKey}' for '{name}' from local machine hive");
                return valueFromMachineSubKey;
            }

            Log.Error($"Couldn't retrieve value for '{name}' from registry");
            return null;
        }

        /// <summary>
        /// Writes an empty string instead of deleting the value. Because GetValueOfStorageSubKey
        /// treats empty as missing, GetPathToConfigFolder then falls back to the machine hive or
        /// returns null.
        /// </summary>
        public static void DeletePathToConfigFolderValue()
        {
            Registry.SetValue(SharedRegistryLocations.SettingsStorageKeyPath(), PathToConfigFolderRegistryValueName, string.Empty);
        }

        /// <summary>
        /// Passes the hive flag as the first argument of SettingsStorageKeyPath, then blanks the
        /// named value the same way.
        /// </summary>
        public static void DeleteLicenseValue(bool inLocalMachineHive, string licenseRegistryValueName)
        {
            Registry.SetValue(SharedRegistryLocations.SettingsStorageKeyPath(inLocalMachineHive), licenseRegistryValueName, string.Empty);
        }

        public static void AddPathToConfigFolderKey(string pathToConfigFolder)
        {
            Registry.SetValue(SharedRegistryLocations.SettingsStorageKeyPath(), PathToConfigFolderRegistryValueName, pathToConfigFolder);
        }

        /// <summary>
        /// Throws KeyNotFoundException for app types other than Excel, Word and PowerPoint. Returns
        /// true when the stored integer is 1, or when the value is absent or not an integer.
        /// Returns false for any other integer, such as the 0 that
        /// SetDisplayModeToCompatibilityMode writes.
        /// </summary>
        public static bool DisplayModeIsBestAppearance(OfficeAppType officeAppType)
        {
            var displayCompatibilityModeKey = DisplayCompatibilityModeKeys[officeAppType];
            var renderingModeValue =
                Registry.GetValue(displayCompatibilityModeKey, DisplayCompatibilityModeValueName, null);
            if (renderingModeValue is int)
            {
                int value = (int)renderingModeValue;
                return value == BackstageIsDisabled;
            }
            else
            {
                Log.Info($"Key '{DisplayCompatibilityModeValueName}' not found in '{displayCompatibilityModeKey}'");
                return true;
            }
        }

        /// <summary>
        /// Writes 0 for Excel, Word, then PowerPoint. A failure stops the remaining writes and is
        /// only logged.
        /// </summary>
        public static void SetDisplayModeToCompatibilityMode()
        {
            try
            {
                Registry.SetValue(ExcelDisplayCompatibilityModeKey, DisplayCompatibilityModeValueName,
                    BackstageIsEnabled);
                Registry.SetValue(WordDisplayCompatibilityModeKey, DisplayCompatibilityModeValueName, BackstageIsEnabled);
                Registry.SetValue(PowerpointDisplayCompatibilityModeKey, DisplayCompatibilityModeValueName, BackstageIsEnabled);
            }
            catch (Exception ex)
            {
                Log.Error($"Couldn't set Display Mode to Compatibility Mode", ex);
            }
        }

        /// <summary>
        /// Returns true only when the Common key holds the integer 2; absent or non-integer values
        /// give false.
        /// </summary>
        public static bool TouchModeIsActive(OfficeVersions officeVersion)
        {
            var pointerMode = Registry.GetValue(OfficeApplicationPath((int)officeVersion, CommonSubPath), OverridePointerModeValueName, null);
            if (pointerMode is int)
            {
                int value = (int)pointerMode;
                return value == 2;
            }
            return false;
        }
        /// <summary>
        /// A missing value name reads as the default 0, so the method returns true unless a
        /// different number is stored.
        /// </summary>
        public static bool OfficeStartsInBackstageView(OfficeVersions officeVersion, string officeAppName)
        {
            var disableBootToOfficeStart =
                Registry.GetValue(OfficeApplicationOptionsPath((int)officeVersion, officeAppName),
                    DisableBootToOfficeStartSubkeyName, BackstageDefaultValue);
            return (int)disableBootToOfficeStart == BackstageDefaultValue;
        }

        /// <summary>
        /// A newValue of true writes 0 and false writes 1, so OfficeStartsInBackstageView
        /// afterwards returns newValue.
        /// </summary>
        public static void StartOfficeInBackstageView(OfficeVersions officeVersion, string officeAppName, bool newValue)
        {
            Registry.SetValue(OfficeApplicationOptionsPath((int)officeVersion, officeAppName),
                DisableBootToOfficeStartSubkeyName,
                newValue ? BackstageIsEnabled : BackstageIsDisabled);
        }


        /// <summary>
        /// Versions below v2016 return null without touching the registry. Otherwise it reads
        /// ADUserName under Common\Identity, and a missing value yields null.
        /// </summary>
        public static string GetAzureActiveDirectoryEmail(OfficeVersions officeVersion)
        {
            if ((int)officeVersion < (int)OfficeVersions.v2016)
            {
                return null;
            }

            return
                (string)Registry.GetValue(OfficeApplicationPath((int)officeVersion, CommonSubPath, IdentitySubPath),
                    ActiveDirectoryUserSubkeyName, null);
        }

        /// <summary>
        /// Does nothing for versions below v2016. The current value is compared as text, so only a
        /// stored "0" skips the write; anything else, including no value, is overwritten with the
        /// integer 0. All errors are logged, not thrown.
        /// </summary>
        public static void TryDisableDesignIdeasPane(OfficeVersions officeVersion)
        {
            if ((int)officeVersion < (int)OfficeVersions.v2016)
            {
                return;
            }

            try
            {
                string powerpointAppName = OfficeAppTypeFinder.GetAppName(OfficeAppType.PowerPoint);
                string basePath = OfficeApplicationOptionsPath((int)officeVersion, powerpointAppName);

                var currentValue = Registry.GetValue(basePath, DesignIdeasPaneSubkeyName, null)?.ToString();
                if (currentValue == "0")
                {
                    Log.Info($"[Design Ideas] Pane is already disabled.");
                }
                else
                {
                    Registry.SetValue(basePath, DesignIdeasPaneSubkeyName, 0);
                    Log.Info($"[Design Ideas] Pane was just disabled.");
                }
            }
            catch (Exception e)
            {
                Log.Error($"[Design Ideas] An exception was thrown", e);
            }

        }
    }
}
