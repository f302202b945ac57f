using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LorviLin.Common.Config
{
    /// <summary>
    /// This class can be used to design the install folder structure of LorviLin
    /// </summary>
    public static class SharedFileSystem
    {
        public const string LorviLinService = "LorviLinService";
        public const string UpdateServiceLogFileBaseName = "UpdateServiceLog";

        /// <summary>
        /// For Jalbera the binaries folder = subfolder named after <c>LorviLin.Excel</c> version, From LorviLin this subfolder is named as <c>Manager</c>
        /// </summary>
        public const string ManagerFolder = "Manager";
        public const string Manager = "LorviLinManager.exe";
        public const string ManagerBaseName = "LorviLinManager";
        public const string ManagerLogFileBaseName = "ManagerLog";
        public const string CertificateBaseName = "LorviLinPublic";
        public const string CertificateMacroBaseName = "LorviLinMacro";
        public const string CertificateExtention = ".cer";
        public const string LorviLinPlusBaseName = "LorviLin_Plus";
        public const string LorviLinPlus = "LorviLin_Plus.xlam";
        public const string HashFileExtension = ".hash";

        /// <summary>
        /// Adapted from this SO : https://stackoverflow.com/a/1600990/14743524 & https://stackoverflow.com/a/31496250/14743524
        /// </summary>
        public static string GetBinariesFolder(string manifestLocation)
        {
            // manifestLocation must not be null, because StartsWith below would throw on it.
            var location = manifestLocation;
            if (location.StartsWith("file:///", StringComparison.OrdinalIgnoreCase))
            {
                location = location.Remove(0, 8);
            }
            if (location.Contains("|"))
            {
                // Only the text before the first '|' is kept, so "C:/Apps/x.vsto|vstolocal"
                // becomes "C:/Apps/x.vsto".
                location = location.Split(new []{'|'}).First();
            }
            location = location.Replace("Jalbera.LorviLin.Excel.vsto", "");
            //This last line is here to remove the specific file name we might see in the LorviLin project (The above line does not occur in Add-in but can happen during LorviLin development)
            return location;
        }

        /// <summary>
        /// Returns the path of the binary folder containing <c>LorviLin.exe, LorviLin.Common, LorviLin.Excel</c>
        /// </summary>
        public static string GetDirectoryFullName(Assembly assembly)
        {
            var fileInfo = GetAssemblyFileInfo(assembly);
            return fileInfo.Directory?.FullName;
        }

        public static FileInfo GetAssemblyFileInfo(Assembly assembly)
        {
            //Adapted from the following stackoverflow question: https://stackoverflow.com/a/283917
            var uriDirectory = new Uri(assembly.CodeBase);
            // AbsolutePath stays percent-escaped, so unescaping turns "%20" back into a space
            // before FileInfo sees the path.
            return new FileInfo(Uri.UnescapeDataString(uriDirectory.AbsolutePath));
        }

        public static string LorviLinInstallFolder(string binariesFolder)
        {
            // A null folder, or one with no parent such as a drive root, yields null.
            return binariesFolder is null ? null : new DirectoryInfo(binariesFolder).Parent?.FullName;
        }

        public static string LorviLinManagerTempFolder(string binariesFolder)
        {
            // The folder needs a parent. Otherwise the install folder is null and Path.Combine
            // throws.
            return binariesFolder is null ? null : Path.Combine(LorviLinInstallFolder(binariesFolder), "ManagerTemp");
        }

        public static string LorviLinServiceInstallFolder(string binariesFolder)
        {
            // This goes two levels up, so "C:\Apps\LorviLin\Manager" gives
            // "C:\Apps\LorviLinService", a sibling of the install folder.
            var parentBinaryFolder = binariesFolder is null ? null : new DirectoryInfo(binariesFolder).Parent?.Parent?.FullName;
            return parentBinaryFolder is null ? null : Path.Combine(parentBinaryFolder, LorviLinService);
        }
    }
}
