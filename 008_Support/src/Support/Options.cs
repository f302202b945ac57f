/*
 * Declares the command-line switches for the CommandLine library's attribute-based parser; each
 * property is filled from the short or long name in its Option attribute.
 */
using CommandLine;

namespace Support
{
    internal class Options
    {
        /// <summary>
        /// Program.Main looks for a literal "-h" in the raw arguments and handles it before any
        /// parsing, so this property never drives that path.
        /// </summary>
        [Option('h', HelpText = "Reset registry keys without opening a new console")]
        public bool SilentlyResetRegistryKeys { get; set; }

        [Option('r', HelpText = "Reset registry keys ")]
        public bool ResetRegistryKeys { get; set; }

        [Option('i', HelpText = "Install reactivation service ")]
        public bool InstallReactivationService { get; set; }

        [Option('s', HelpText = "Storage Account Name")]
        public string StorageName { get; set; }

        [Option('d', HelpText = "Distant Library Name")]
        public string DistantLibraryName { get; set; }

        [Option('l', HelpText = "Local Library Name")]
        public string LocalLibraryName { get; set; }

        [Option('k', HelpText = "Key")]
        public string Key { get; set; }

        /// <summary>
        /// Program.Main also checks the raw arguments for "--silent" itself when building the
        /// console app.
        /// </summary>
        [Option("silent", HelpText = "Allow to run synchronization silently")]
        public bool Silent { get; set; }
    }
}
