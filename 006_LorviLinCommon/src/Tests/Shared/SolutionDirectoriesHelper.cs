/*
 * Locates fixed directories around the executing test assembly and prepares empty or new temporary
 * folders. BinariesDirectory is computed once from the executing assembly and cached. Every other
 * location is derived from it: Config sits beside its parent, the engine directory is two levels
 * up, and the solution directory is one level further. The test project folders and the image
 * folder are named children of the solution directory.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using LorviLin.Common.Config;
using LorviLin.Common.Extensions;

namespace Tests.Shared
{
    internal static class SolutionDirectoriesHelper
    {
        private static DirectoryInfo _binariesDirectory;

        public static DirectoryInfo BinariesDirectory
        {
            get
            {
                // The first access computes and stores the directory, and later accesses reuse it.
                // No lock guards this.
                if (_binariesDirectory != null)
                {
                    return _binariesDirectory;
                }

                _binariesDirectory = new DirectoryInfo(SharedFileSystem.GetDirectoryFullName(Assembly.GetExecutingAssembly()));
                return _binariesDirectory;
            }
        }

        public static DirectoryInfo ConfigDirectory => new DirectoryInfo(Path.Combine(BinariesDirectory.Parent.FullName, "Config"));

        public static DirectoryInfo IntegrationTestsProjectDirectory => new DirectoryInfo(Path.Combine(SolutionDirectory.FullName, "Tests.Integration"));

        public static DirectoryInfo TestsProjectDirectory => new DirectoryInfo(Path.Combine(SolutionDirectory.FullName, "Tests"));

        /// <summary>
        /// Example: binaries in C:\sol\Engine\bin\Debug give C:\sol\Engine here and C:\sol as the
        /// solution directory.
        /// </summary>
        public static DirectoryInfo EngineDirectory => BinariesDirectory.Parent.Parent;

        public static DirectoryInfo SolutionDirectory => EngineDirectory.Parent;

        public static DirectoryInfo ImageDirectory => new DirectoryInfo(Path.Combine(SolutionDirectory.FullName, "image sources"));

        public static void EnsureExistsAndEmpty(this DirectoryInfo directory)
        {
            if (directory.Exists)
            {
                try
                {
                    // After a failure, one retry follows a one-second pause. An exception from the
                    // retry propagates to the caller.
                    directory.SaferDeleteContent();
                }
                catch (Exception)
                {
                    Thread.Sleep(1000);
                    directory.SaferDeleteContent();
                }
            }
            else
            {
                directory.Create();
            }
        }

        public static DirectoryInfo CreateNewTempFolder()
        {
            var directoryInfo = new DirectoryInfo(GetNewTempPath());
            directoryInfo.Create();
            return directoryInfo;
        }

        private static string GetNewTempPath()
        {
            // A new GUID name makes each folder distinct, and CreateNewTempFolder creates it at
            // once.
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        }
    }
}
