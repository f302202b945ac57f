using System;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Language;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Config
{
    /// <summary>
    /// This class defines the folders and their possible locations inside the install folder
    /// </summary>
    public static class FileSystem
    {
        #region Folders for administrator configuration files

        /// <summary>
        /// This folder contains the configuration and shortcut files used by Lorvilin
        /// </summary>
        private const string _Config = "Config";

        /// <summary>
        /// This folder contains the new, to be installed configuration and shortcut files.
        /// These are then copied inside the Config folder after the file system limit is reached
        /// </summary>
        private const string _NewConfig = "NewConfig";

        /// <summary>
        /// This folder contains the default shortcuts
        /// </summary>
        private const string _ConfigDefaultShortcuts = "Config\\DefaultSettings";

        /// <summary>
        ///  This folder contains the powerpoint related configurations
        /// </summary>
        private const string _PowerPointCustomization = "Config\\PowerPoint";

        /// <summary>
        /// This folder contains the xml needed to generate the shapes library
        /// </summary>
        private const string _PowerPointShapeLib = "Config\\PowerPoint\\ShapeLibrary";

        /// <summary>
        /// This folder contains the thumbnails associated to each shape of the Shape Library 
        /// </summary>
        private const string _PowerPointShapeLibThumbNails = "Config\\PowerPoint\\ShapeLibrary\\ShapeLibThumbnails";

        /// <summary>
        /// This folder contains the xml needed to generate the slide library
        /// </summary>
        private const string _PowerPointSlideLib = "Config\\PowerPoint\\SlideLibrary";

        /// <summary>
        /// This folder contains the thumbnails associated to each slide of the Slide Library
        /// </summary>
        private const string _PowerPointSlideLibThumbNails = "Config\\PowerPoint\\SlideLibrary\\SlideLibThumbnails";

        /// <summary>
        /// This folder contains the templates and the slide layouts used in LorviLin.
        /// </summary>
        private const string _PowerPointTemplates = "Config\\PowerPoint\\Templates";

        /// <summary>
        /// This folder contains the powerpont custmization resources. Currently, this is only the Template and the Slide Layout resources.
        /// </summary>
        private const string _PowerPoint = "Config\\PowerPoint";

        /// <summary>
        /// This folder contains the administrator defined SHAPE styles.
        /// </summary>
        private const string _PowerPointAdminStyles = "Config\\PowerPoint\\Styles";

        /// <summary>
        /// This folder contains the word library
        /// </summary>
        private const string _WordLibrary = "Config\\Word\\Library";

        /// <summary>
        /// This folder contains the thumbnails associated to each shape of the Shape Library 
        /// </summary>
        private const string _wordShapeLibThumbnails = "Config\\Word\\Library\\LibThumbnails";

        /// <summary>
        /// This folder contains the word customization
        /// </summary>
        private const string _WordCustomization = "Config\\Word";

        /// <summary>
        /// This folder contains the templates available in Word
        /// </summary>
        private const string _WordTemplates = "Config\\Word\\Templates";

        /// <summary>
        /// This folder contains the excel customization
        /// </summary>
        private const string _ExcelCustomization = "Config\\Excel";

        /// <summary>
        /// This folder contains the Sheet library
        /// </summary>
        private const string _ExcelSheetLib = "Config\\Excel\\SheetLibrary";

        /// <summary>
        /// This folder contains the thumbnails of the Sheet Library
        /// </summary>
        private const string _ExcelSheetLibThumbNails = "Config\\Excel\\SheetLibrary\\LorviLinThumbNailImages";

        /// <summary>
        /// This folder contains the Table Styles
        /// </summary>
        private const string _ExcelTableStyles = "Config\\Excel\\Table Styles";

        /// <summary>
        /// This folder contains the thumbnails of the Table Styles
        /// </summary>
        private const string _ExcelTableStylesThumbnails = "Config\\Excel\\Table Styles\\Thumbnails";

        /// <summary>
        /// This folder contains hidden table version with number formats for printing purposes
        /// </summary>
        private const string _ExcelTableStylesPrintImages = "Config\\Excel\\Table Styles\\SmartPrintImages";
        #endregion

        #region Folders for components updates

        /// <summary>
        /// This folder contains the new, to be installed softwares. 
        /// </summary>
        private const string _Update = "Tmp";

        /// <summary>
        /// This folder contains intermediate results during the update installation process.
        /// </summary>
        private const string _Temp = "Temp";

        /// <summary>
        /// This folder contains the new component installers downloaded during the update process.
        /// </summary>
        private const string _Download = "Download";

        /// <summary>
        /// This folder contains old versions of the Sofware/CustomizationFiles
        /// </summary>
        private const string _ToBeDeleted = "Del";


        /// <summary>
        /// This folder contains update files downloaded from the SharePoint. This folder content will be copied later 
        /// to the pending updates folder
        /// </summary>
        private const string _Cloud = "Cloud";

        public const string AutoUpdate_RemoteFolderName = "Updates";
        public const string AutoUpdate_DownloadFolderName = "UpdatesDownload";
        public const string AutoUpdate_UnpackBinaries = "UnpackBinaries";
        public const string AutoUpdate_NewBinaries = "NewBinaries";
        public const string AutoUpdate_OldBinaries = "OldBinaries";
        public const string AutoUpdate_Binaries = "Binaries";
        #endregion

        private const string _UserFolderName = "LorviLin";

        public const string LorviLinEngineDllName = "Jalbera.LorviLin.Engine.dll";

        /// <summary>
        ///  This static folder contains the default library and tombstones used in LorviLin's installs
        /// </summary>
        public static string BinariesFolder => _binariesFolderLazy.Value;

        /// <summary>
        /// This method returns the path to the customization folder of the current Installation.
        /// </summary>
        /// <returns></returns>
        private static string GetBinariesFolder()
        {
            try
            {
                var manifestLocation = RegistryLocations.GetManifestLocation();
                Logging.Log.Info("path to Manifest: " + manifestLocation);
                // A null manifest location is only logged; the lookup still goes on with it.
                if (manifestLocation == null)
                {
                    Logging.Log.Info("manifestLocation is NULL, this is only supposed to happen in DEBUG when the Excel Tools project wasn't built. This happens if you just build PPT or WORD after cleaning the solution. That is why you should always rebuild");
                }
                var pathToInstall = SharedFileSystem.GetBinariesFolder(manifestLocation);
                Logging.Log.Info("path to Binaries: " + pathToInstall);
                return pathToInstall;
            }
            catch (Exception ex)
            {
                // Any failure of either lookup ends here, and the null returned is kept by
                // _binariesFolderLazy.
                Logging.Log.Fatal("GetBinariesFolder", ex);
                return null;
            }
        }

        /// <summary>
        /// Lazy keeps the first result for the lifetime of the process. GetBinariesFolder catches
        /// every exception and returns null, so a failed lookup leaves BinariesFolder null for
        /// good, and every path built from it inherits that null.
        /// </summary>
        private static readonly Lazy<string> _binariesFolderLazy = new Lazy<string>(GetBinariesFolder);

        /// <summary>
        /// This static property returns the path of the LorviLin install folder.
        /// </summary>
        public static string InstallFolder => _installFolderLazy.Value;

        private static readonly Lazy<string> _installFolderLazy = new Lazy<string>(() =>
        {
            return SharedFileSystem.LorviLinInstallFolder(BinariesFolder);
        });

        /// <summary>
        /// This static property returns the path of the LorviLin Service install folder.
        /// </summary>
        public static string LorviLinServiceFolder => _lorviLinServiceFolderLazy.Value;

        private static readonly Lazy<string> _lorviLinServiceFolderLazy = new Lazy<string>(() =>
        {
            return SharedFileSystem.LorviLinServiceInstallFolder(BinariesFolder);
        });

        /// <summary>
        /// This static property returns the path of the LorviLin Resource folder
        /// </summary>
        public static string ResourceFolder => _resourceFolder.Value;

        private static readonly Lazy<string> _resourceFolder = new Lazy<string>(GetResourceFolder);

        public static string OnboardingVideosPath => _OnboardingVideosPathLazy.Value;

        private static readonly Lazy<string> _OnboardingVideosPathLazy = new Lazy<string>(() =>
        {
            return Path.Combine(BinariesFolder, "OnboardingVideos");
        });

        /// <summary>
        /// This method gets the absolute path to the resource folder in our install folder
        /// </summary>
        /// <returns>the absolute path to the resource folder</returns>
        private static string GetResourceFolder()
        {
            // BinariesFolder is null when its lookup failed. Returning null here keeps
            // DirectoryInfo from throwing on a null path, and _resourceFolder then keeps that
            // null.
            if (BinariesFolder == null)
            {
                return null;
            }

            // FullName turns a relative binaries path into an absolute one, resolved against the
            // current directory.
            var absolutePath = new DirectoryInfo(BinariesFolder).FullName;
            return PathHelper.Combine(absolutePath, "Resources");
        }

        /// <summary>
        /// This method returns the path to the configuration folder.
        /// </summary>
        /// <returns>the absolute path to the config folder</returns>
        public static string GetPathToConfigFolder()
        {
            var configFolder = RegistryLocations.GetPathToConfigFolder();
            // The registry value is used only if it holds a Config subfolder, and the value
            // returned is that parent folder, not Config itself. Example: a registry value of
            // \\server\share is kept only when \\server\share\Config exists; otherwise the install
            // folder is used.
            if (string.IsNullOrEmpty(configFolder) || !Directory.Exists(Path.Combine(configFolder, _Config)))
            {
                configFolder = InstallFolder;
            }

            return configFolder;
        }

        /// <summary>
        /// This method indicates if the setup was a single installation for current user. 
        /// This is determined by verifing if install folder is included in the user application data appfolder.
        /// </summary>
        /// <returns></returns>
        public static bool IsSingleUserInstall()
        {
            // A null InstallFolder makes the DirectoryInfo constructor throw
            // ArgumentNullException.
            DirectoryInfo appdata = new DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));
            return new DirectoryInfo(InstallFolder).IsSubFolderOf(appdata);
        }

        /// <summary>
        /// A new DirectoryInfo is built on every read, so it reflects the current user's roaming
        /// AppData.
        /// </summary>
        private static DirectoryInfo ApplicationData
        {
            get
            {
                return new DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));
            }
        }

        /// <summary>
        /// This folder sits under the install folder, not the binaries folder.
        /// </summary>
        public static string ChromiumBinariesFolder => Path.Combine(InstallFolder, "ChromiumBinaries");

        public static string UpdaterFileName => "BackupLorviLinUpdater.exe";

        private static bool? _ConfigFolderAccessible = null;

        private static bool ConfigFolderAccessible
        {
            get
            {
                if (!_ConfigFolderAccessible.HasValue)
                {
                    // This is evaluated once and then kept, so a config folder that appears or
                    // disappears later is not noticed until the process restarts. Directory.Exists
                    // returns false for a null path, so a null configuration root counts as
                    // inaccessible.
                    _ConfigFolderAccessible = Directory.Exists(_PathToConfigFolder);
                }

                return _ConfigFolderAccessible.Value;
            }
        }

        /// <summary>
        /// This static property returns the path of the configuration folder used in LorviLin. 
        /// Technically this value can either corresponds to the LorviLin install folder or the server farm.
        /// </summary>
        public static string PathToConfigFolder
        {
            get
            {
                // Every fullPath accessor in this class goes through this property, so all of them
                // throw ErrorMessageException when the root is missing. The relative forms never
                // read it and cannot throw here.
                if (!ConfigFolderAccessible)
                {
                    throw new Exceptions.ErrorMessageException(Messages.Instance.ConfigFolderInaccessible + _PathToConfigFolder);
                }

                return _PathToConfigFolder;
            }
        }

        private static string _PathToConfigFolder => _PathToConfigFolderLazy.Value;

        /// <summary>
        /// This is read once. Calling GetPathToConfigFolder directly reads the registry again and
        /// may return a different folder than PathToConfigFolder.
        /// </summary>
        private static readonly Lazy<string> _PathToConfigFolderLazy = new Lazy<string>(GetPathToConfigFolder);

        public static string DesktopPath => Environment.GetFolderPath(Environment.SpecialFolder.Desktop);

        /// <summary>
        /// This goes through Config(), so it throws when the config folder is inaccessible.
        /// Example: a root of D:\App gives D:\App\Config\Content\Tombstones.
        /// </summary>
        public static string DefaultTombstonePathInConfig => Path.Combine(Config(), ContentFolderName, TombstonesFolderName);

        public static string DefaultLibraryPathInConfig => Path.Combine(Config(), ContentFolderName, DefaultLibraryFolderName);

        /// <summary>
        /// This method returns the configuration folder's path used in LorviLin if true, otherwise a relative path. 
        /// Technically this value can either corresponds to the LorviLin install folder or the server farm.
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string Config(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _Config;
            }

            // Example: a configuration root of D:\App gives D:\App\Config.
            return PathToConfigFolder + "\\" + _Config;
        }

        /// <summary>
        /// This method returns the configuration folder's path of configuration and shortcut files used in LorviLin if true, otherwise a relative path. 
        /// Technically this value can either corresponds to the LorviLin install folder or the server farm.
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        private static string NewConfig(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _NewConfig;
            }

            // Unlike Config, this is built on the install folder rather than the configuration
            // root, so it does not depend on the config folder being accessible.
            return InstallFolder + "\\" + _NewConfig;
        }

        /// <summary>
        /// This static property returns an DirectoryInfo object of the configuration folder's path used in LorviLin . 
        /// Technically this value can either corresponds to the LorviLin install folder or the server farm.
        /// </summary>
        public static DirectoryInfo ConfigFolder
        {
            get
            {
                return new DirectoryInfo(Config());
            }
        }

        /// <summary>
        /// This property returns an DirectoryInfo object of the configuration, new configuration and shortcut folder's path used in LorviLin . 
        /// Technically this value can either corresponds to the LorviLin install folder or the server farm.
        /// </summary>
        public static DirectoryInfo NewConfigFolder
        {
            get
            {
                return new DirectoryInfo(NewConfig());
            }
        }

        /// <summary>
        /// This method returns the default shortcut's folder. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string ConfigDefaultShortcuts(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _ConfigDefaultShortcuts;
            }

            return PathToConfigFolder + "\\" + _ConfigDefaultShortcuts;
        }

        const string _IntegratorGitRepoName = "Customization";

        /// <summary>
        /// This property returns the folder from which we retreive updates.
        /// </summary>
        public static DirectoryInfo PendingUpdates
        {
            get
            {
                // The update staging folder is named "Tmp" and sits in the install folder,
                // separate from the per-user "Temp" folder. This getter does not create it.
                return new DirectoryInfo(InstallFolder + "\\" + _Update);
            }
        }
        /// <summary>
        /// This property returns the folder from which we copy updates downloaded from SharePoint.
        /// </summary>
        public static DirectoryInfo CloudUpdates
        {
            get
            {
                return new DirectoryInfo(InstallFolder + "\\" + _Cloud);
            }
        }

        /// <summary>
        /// This property returns the obsolete folder.
        /// </summary>
        public static DirectoryInfo ToBeDeletedFolder
        {
            get
            {
                return new DirectoryInfo(InstallFolder + "\\" + _ToBeDeleted);
            }
        }

        /// <summary>
        /// This property returns the folder in which new software intallers are downloaded during the updates retrieval.
        /// </summary>
        public static DirectoryInfo GetOrCreateDownload
        {
            // Reading this property creates Tmp\Download under the install folder, and creates Tmp
            // too if it is missing.
            get { return EnsureFolderIsCreated(PendingUpdates.FullName + "\\" + _Download); }
        }

        /// <summary>
        /// DirectoryInfo.Create also creates missing parent folders and does nothing if the folder
        /// already exists. A folder created by another process between the check and the call
        /// therefore does not fail here.
        /// </summary>
        public static DirectoryInfo EnsureFolderIsCreated(string folderPath)
        {
            var folder = new DirectoryInfo(folderPath);
            if (!folder.Exists)
            {
                folder.Create();
            }
            return folder;
        }

        #region Update Service 
      
        public static bool UpdateServiceIsInstalled()
        {
            // A using block accepts null and then skips Dispose, so a missing service needs no
            // special case.
            using (var service = FileSystem.GetUpdateService())
            {
                return service != null;
            }
        }

        public static ServiceController GetUpdateService()
        {
            // The service name must match exactly, including case. SingleOrDefault returns null
            // when no service matches and throws if more than one does. The caller owns the
            // returned controller and must dispose it.
            return ServiceController.GetServices().SingleOrDefault(s => s.ServiceName == LorvilinUpdateServiceName);
        }
        public const string LorvilinUpdateServiceName = "LorviLinUpdateService";
        #endregion

        /// <summary>
        /// The results folder is placed on the desktop and is not created here.
        /// </summary>
        public static string MigrationResults => Path.Combine(DesktopPath, _MigrationResults);
        private const string _MigrationResults = "Conversion Results";
        public const string ConvertedLibraryResult = "Converted Library";
        private const string _Log = "Log";
        private const string _Stats = "Stats";

        /// <summary>
        /// This is a fixed path on drive C, independent of any install or configuration folder.
        /// </summary>
        public static string IntegratorGitRepo => Path.Combine("C:\\", _IntegratorGitRepoName);

        /// <summary>
        /// Every read rebuilds the path and creates the folder if it is missing, so all per-user
        /// paths built on it have an existing parent.
        /// </summary>
        public static DirectoryInfo LorviLinUserFolder => EnsureFolderIsCreated(Path.Combine(ApplicationData.FullName, _UserFolderName));

        /// <summary>
        /// The Windows user name is part of the file name, for example UserSettings_alice.xml.
        /// </summary>
        public static string UserSettingsPath =>
            Path.Combine(LorviLinUserFolder.FullName, $"UserSettings_{Environment.UserName}.xml");

        public static string LibraryRootsMap =>
            Path.Combine(LorviLinUserFolder.FullName, "LibraryRootsMap.json");

        public static string EdgeDataPath =>
            Path.Combine(LorviLinUserFolder.FullName, "Edge");

        /// <summary>
        /// This creates the Log folder on every read if it is missing.
        /// </summary>
        public static string Log => EnsureFolderIsCreated(Path.Combine(LorviLinUserFolder.FullName, _Log)).FullName;

        public static string ChromiumLog => Path.Combine(Log, "chromium.log");

        public static string Stats => EnsureFolderIsCreated(Path.Combine(LorviLinUserFolder.FullName, _Stats)).FullName;

        #region powerpoint paths

        /// <summary>
        /// This is a location for user files in appdata
        /// %userprofile%\appdata\roaming\lorvilin\userconfig
        /// it will be equal to %userprofile%\appdata\roaming\lorvilin\systemconfig when config is written in the registry
        /// nothing should be written there
        /// </summary>
        private static DirectoryInfo UserConfigFolder => EnsureFolderIsCreated(Path.Combine(LorviLinUserFolder.FullName, _UserConfigFolderName));

        private const string _UserConfigFolderName = "UserConfig";

        public static DirectoryInfo PowerPointUserConfigDirectory => EnsureFolderIsCreated(Path.Combine(UserConfigFolder.FullName, _PowerPointFolderName));

        private const string _PowerPointFolderName = "PowerPoint";

        public static DirectoryInfo PowerPointShapeStylesUserDirectory =>
            EnsureFolderIsCreated(Path.Combine(PowerPointUserConfigDirectory.FullName, _stylesFolderName));
        private const string _stylesFolderName = "Styles";

        public static DirectoryInfo PowerPointTableStylesUserDirectory =>
            EnsureFolderIsCreated(Path.Combine(PowerPointUserConfigDirectory.FullName, _stylesFolderName,
                _tableStylesFolderName));
        private const string _tableStylesFolderName = "Tables";

        public static DirectoryInfo PowerPointSlideMigrationUserDirectory
            => EnsureFolderIsCreated(Path.Combine(PowerPointUserConfigDirectory.FullName, _slideMigrationUser));
        private const string _slideMigrationUser = "SlideMigrations";

        /// <summary>
        /// Static readonly fields are initialised in textual order when the type initialises, so
        /// this line must stay above CacheTemplatesPath and CurrentTemplatesPath, which read it.
        /// Reading LorviLinUserFolder here also means that initialising FileSystem creates the
        /// roaming LorviLin folder. A failure there surfaces as a TypeInitializationException on
        /// any later use of the class.
        /// </summary>
        private static readonly string LorviLinConfigurationPath = Path.Combine(LorviLinUserFolder.FullName, "Content", "LorviLin Configuration");
        /// <summary>
        /// The literals here and on the line above repeat the values of ContentFolderName,
        /// LorvilinConfigurationFolderName and TemplatesFolderName. Changing one without the others
        /// makes them diverge.
        /// </summary>
        public static readonly string LibraryTemplatesRelativePath = Path.Combine("LorviLin Configuration", "Templates");
        private static readonly string CacheTemplatesPath = Path.Combine(LorviLinConfigurationPath, "Templates", "Cache");
        private static readonly string CurrentTemplatesPath = Path.Combine(LorviLinConfigurationPath, "Templates", "Current");

        /// <summary>
        /// This sub-folder is used in sync with the SP
        /// </summary>
        public const string ContentFolderName = "Content";

        public const string LorvilinConfigurationFolderName = "LorviLin Configuration";

        public const string TemplatesFolderName = "Templates";

        public const string TombstonesFolderName = "Tombstones";

        //shape library thumbnail cache
        public const string LibraryCachePowerpointFolderName = "LibraryCache";
        public const string LibraryCacheExcelFolderName = "LibraryCacheExcel";
        public const string LibraryCacheWordFolderName = "LibraryCacheWord";

        public const string DefaultLibraryFolderName = "DefaultLibrary";

        /// <summary>
        /// Each read creates the folder if it is missing.
        /// </summary>
        public static DirectoryInfo ExistingCacheTemplatesFolder => EnsureFolderIsCreated(CacheTemplatesPath);
        public static DirectoryInfo ExistingCurrentTemplatesFolder => EnsureFolderIsCreated(CurrentTemplatesPath);

        /// <summary>
        /// This static method returns the path to the powerpoint related configurations folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointDeprecatedShapeLibThumbNails(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointShapeLibThumbNails;
            }

            return PathToConfigFolder + "\\" + _PowerPointShapeLibThumbNails;
        }

        /// <summary>
        /// This static method returns the path to the ShapeLibrary folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointDeprecatedShapeLib(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointShapeLib;
            }

            return PathToConfigFolder + "\\" + _PowerPointShapeLib;
        }

        /// <summary>
        /// This static method returns the path to the administrator defined SHAPE styles.
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointAdminStyles(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointAdminStyles;
            }

            return PathToConfigFolder + "\\" + _PowerPointAdminStyles;
        }

        /// <summary>
        /// This static method returns the path to the PowerPoint ShapeLib folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointDeprecatedSlideLibThumbNails(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointSlideLibThumbNails;
            }

            return PathToConfigFolder + "\\" + _PowerPointSlideLibThumbNails;
        }

        /// <summary>
        /// This static method returns the path to the SlideLibrary folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointDeprecatedSlideLib(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointSlideLib;
            }

            return PathToConfigFolder + "\\" + _PowerPointSlideLib;
        }

        /// <summary>
        /// This static method returns the path to the PowerPoint Customization folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointCustomization(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointCustomization;
            }

            return PathToConfigFolder + "\\" + _PowerPointCustomization;
        }

        /// <summary>
        /// This static method returns the path to the Templates folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPointTemplates(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPointTemplates;
            }

            return PathToConfigFolder + "\\" + _PowerPointTemplates;
        }

        /// <summary>
        /// This static method returns the path to the PowerPoint folder containing Template and slide layout resources folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string PowerPoint(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _PowerPoint;
            }

            return PathToConfigFolder + "\\" + _PowerPoint;
        }

        private const string _PowerPointTocAlgos = "agenda default designs";

        public static string PowerPointTocAlgorithms => Path.Combine(BinariesFolder, _PowerPointTocAlgos);

        /// <summary>
        /// This static method returns the app data folder for styles AdminShape folder is to be used in ppt install as last resort
        /// </summary>
        public static DirectoryInfo PowerPointShapeStylesAdminDirectory
            =>
            EnsureFolderIsCreated(PathToConfigFolder + "\\" + _PowerPointAdminStyles);

        /// <summary>
        /// This creates Styles\Tables under the configuration root, including Styles if it is
        /// missing. It throws if the configuration root is inaccessible.
        /// </summary>
        public static DirectoryInfo PowerPointTableStylesAdminDirectory
            =>
            EnsureFolderIsCreated(PathToConfigFolder + "\\" + _PowerPointAdminStyles + "\\" + _tableStylesFolderName);
        #endregion

        #region word paths

        /// <summary>
        /// This static method returns the path to the word library folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string WordDeprecatedLibrary(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _WordLibrary;
            }

            return PathToConfigFolder + "\\" + _WordLibrary;
        }

        /// <summary>
        /// This static method returns the path to the word shape library thumbnails folder if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string WordDeprecatedShapeLibThumbNails(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _wordShapeLibThumbnails;
            }

            return PathToConfigFolder + "\\" + _wordShapeLibThumbnails;
        }

        /// <summary>
        /// This static method returns the path to the word group 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string WordCustomization(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _WordCustomization;
            }

            return PathToConfigFolder + "\\" + _WordCustomization;
        }

        /// <summary>
        /// This static method returns the path to the word templates' customization
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string WordTemplates(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _WordTemplates;
            }

            return PathToConfigFolder + "\\" + _WordTemplates;
        }
        #endregion

        #region Excel
        /// <summary>
        /// This static method returns the path to the Excel macro workbook if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string ExcelMacroWorkbook(bool fullPath = true)
        {
            if (!fullPath)
            {
                return "LorviLin_Plus.xlam";
            }

            // The macro workbook is looked up in the install folder, never in the configuration
            // root.
            return InstallFolder + "\\" + "LorviLin_Plus.xlam";
        }

        /// <summary>
        /// This static method returns the path to the Excel customization folder if fullpath is true, otherwise a relative path. Is still used until 6.8
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string ExcelDeprecatedSheetLibThumbNails(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _ExcelSheetLibThumbNails;
            }

            return PathToConfigFolder + "\\" + _ExcelSheetLibThumbNails;
        }

        /// <summary>
        /// This static method returns the path to the SheetLibrary folder, containing the xml file if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string ExcelDeprecatedSheetLibrary(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _ExcelSheetLib;
            }

            return PathToConfigFolder + "\\" + _ExcelSheetLib;
        }

        /// <summary>
        /// This static method returns the path to the Table Styles folder, containing the xml file if fullpath is true, otherwise a relative path. 
        /// </summary>
        /// <param name="fullPath"></param>
        /// <returns></returns>
        public static string ExcelTableStylesFolder(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _ExcelTableStyles;
            }

            return PathToConfigFolder + "\\" + _ExcelTableStyles;
        }

        /// <summary>
        /// This static method returns the path to the Table Styles thumbnails folder, containing the xml file if fullpath is true, otherwise a relative path. 
        /// </summary>
        public static string ExcelTableStylesThumbnails =>
            PathToConfigFolder + "\\" + _ExcelTableStylesThumbnails;

        /// <summary>
        /// This static method contains the templates for admin table styles generating
        /// </summary>
        public static string ExcelTableStylesTemplate => BinariesFolder;

        /// <summary>
        /// This method contains print ready table styles for each table style
        /// </summary>
        public static string ExcelTableStylesPrintImages =>
            PathToConfigFolder + "\\" + _ExcelTableStylesPrintImages;

        /// <summary>
        /// This folder contains defaults files for excel (sheetlibrary, tablestyles,..) 
        /// </summary>
        public static string ExcelCustomization(bool fullPath = true)
        {
            if (!fullPath)
            {
                return _ExcelCustomization;
            }

            return PathToConfigFolder + "\\" + _ExcelCustomization;
        }
        #endregion

        /// <summary>
        /// This static property returns the path to the Local Temp folder, creating it if needed.
        /// </summary>
        public static string Temp
        {
            get
            {
                // Temp lives under the roaming per-user folder and is checked on every read. If
                // creating it fails, the failure is logged and rethrown as ErrorMessageException
                // with the original exception inside.
                var local = new DirectoryInfo(Path.Combine(LorviLinUserFolder.FullName, _Temp));

                if (local.Exists)
                {
                    return local.FullName;
                }
                try
                {
                    local.Create();
                }
                catch (Exception ex)
                {
                    Logging.Log.Fatal("temp folder missing. Could not create it", ex, _Temp);
                    throw new Exceptions.ErrorMessageException(Messages.Instance.LorviLinCustomizationCorrupted, ex);
                }
                return local.FullName;
            }
        }

        public static void TryCleanTempDir()
        {
            try
            {
                // Any exception here is only logged, including one thrown by the Temp getter, so
                // callers cannot tell whether the folder was emptied.
                new DirectoryInfo(Temp).SaferDeleteContent();
            }
            catch
            {
                LorviLin.Common.Logging.Log.Error("Couldn't clean temp dir...");
            }
        }

        /// <summary>
        /// This method creates a file info in the temporary folder. If this file already exists we ensure that this name is unique.
        /// </summary>
        /// <param name="appendToFilename">optionally append this to the end of the filename</param>
        /// <param name="removeDots">
        /// lets large filenames be appended data even if Slide.nope returns .png and CreateFile expects .bmp
        /// </param>
        /// <returns>a temp file in the Lorvilin Temporary Folder that is guarenteed not to override an existing file</returns>
        public static FileInfo CreateTempFileInfo(string appendToFilename = "", bool removeDots = false)
        {
            // Only a path is built and nothing is created on disk, so the caller must create the
            // file. A second random name is drawn only when the first already exists, and that
            // second path is returned as it is.
            var filePath = new FileInfo(GetTemporaryPath(appendToFilename, removeDots));
            if (!filePath.Exists)
            {
                return filePath;
            }
            filePath = new FileInfo(GetTemporaryPath(appendToFilename, removeDots));
            return filePath;
        }

        static string GetTemporaryPath(string appendToFilename, bool removeDots)
        {
            // GetRandomFileName returns eight characters, a dot and three more, such as
            // "abcdefgh.ijk". With appendToFilename "_x" the path ends in "abcdefgh.ijk_x.tmp".
            // With removeDots it ends in "abcdefghijk_x", and with an empty suffix it ends in
            // "abcdefghijk".
            var name = Path.GetRandomFileName();
            if (removeDots)
            {
                name = name.Replace(".", "");
            }
            // With removeDots the suffix is appended verbatim and no default extension is added,
            // so the caller controls the whole ending.
            var suffix = removeDots ? appendToFilename : MakeSureHasExtension(appendToFilename);
            return Path.Combine(Temp, name) + suffix;
        }

        public const string DefaultExtensionForTempFile = ".tmp";

        static string MakeSureHasExtension(string path)
        {
            if (Path.HasExtension(path))
            {
                return path;
            }
            else
            {
                return path + DefaultExtensionForTempFile;
            }
        }

        /// <summary>
        /// This method creates a file info in the temporary folder. If the file already exists, we overwrite it. If you pass an index, then it tries to suffix the index.
        /// Example: Text.txt will try to create in order Text.txt, Text_1.txt, Text_2.txt, etc. if index stayed to 0
        /// </summary>
        /// <param name="fileName">File name with extension</param>
        /// <param name="index">Optional: Index to start with</param>
        /// <returns>A file info object newly created</returns>
        public static FileInfo ForceCreateNewTempFileWithName(string fileName, int index = 0)
        {
            // Index 0 keeps the name unchanged; otherwise the index goes before the extension.
            // Example: "Report.xlsx" with index 2 becomes "Report_2.xlsx".
            var currFileName = index != 0 ? string.Format("{0}_{1}{2}", Path.GetFileNameWithoutExtension(fileName), index, Path.GetExtension(fileName)) : fileName;
            var filePath = new FileInfo(Path.Combine(Temp, currFileName));

            // An existing file with that name is deleted, which gives the overwrite behaviour.
            if (File.Exists(filePath.FullName))
            {
                filePath.SaferDelete();
            }

            // If the file still exists after the delete attempt, the method recurses with index +
            // 1, and it keeps doing so for each name that cannot be cleared.
            if (!File.Exists(filePath.FullName))
            {
                return filePath;
            }

            return ForceCreateNewTempFileWithName(fileName, index + 1);
        }

        /// <summary>
        /// This method creates a sub folder in the Temp directory, with a unique random name
        /// </summary>
        /// <returns>The DirectoryInfo of this newly created folder</returns>
        public static DirectoryInfo CreateTempSubFolder()
        {
            // removeDots with an empty suffix gives a name with no dot and no .tmp ending, so it
            // can serve as a folder name.
            DirectoryInfo directory = new DirectoryInfo(CreateTempFileInfo("", true).FullName);
            directory.Create();
            return directory;
        }

        public const string SettingsFileName = "ApplicationSettings.bin";

        public const string TemplateFile = "StyleTemplate.xlsm";

        /// <summary>
        /// This field holds the full path of the template excel file
        /// </summary>
        public static readonly string DefaultTemplatePath = ExcelTableStylesTemplate + "\\" + TemplateFile;
    }
}
