using System.IO;

namespace LorviLin.Common.Config
{
    /// <summary>
    /// Settings of the running application (add-in host, service or tool).
    /// </summary>
    public static class ApplicationConfig
    {
        /// <summary>
        /// Full path of this application's log file, in the log folder, named after the application.
        /// </summary>
        public static string LogFile => Path.Combine(FileSystem.Log,
            Path.GetFileNameWithoutExtension(System.AppDomain.CurrentDomain.FriendlyName) + DataFilesExtensions.GetExtension(Constants.ExtensionWithoutDot.Log));
    }
}
