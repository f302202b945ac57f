/*
 * Detects once, in the static constructor, how the process was started: from tests, from CI, in
 * debug, or as an embedded preview-pane host. Each flag comes from the command-line arguments, the
 * app domain name, the parent process or the CI environment variable. Any failure while probing is
 * logged and treated as false. Only IsRunningFromPreviewPane can be changed afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;
using LorviLin.Common.Processes;

namespace LorviLin.Common.Config
{
    public static class EnvironmentDetector
    {
        public static readonly bool IsRunningFromTests;
        public static readonly bool IsRunningFromCI;
        public static readonly bool Debug;
        public static bool IsRunningFromPreviewPane { get; set; }

        private const string SupportExeAppDomain = "Support.exe";
        public const string ExcelCleanAppDomain = "LorviLinMarshalledDomain";

        /// <summary>
        /// Order matters: GetRunningFromTests reads Debug and IsRunningFromPreviewPane, so both
        /// must be assigned first or it would see their default false.
        /// </summary>
        static EnvironmentDetector()
        {
            Debug = GetDebug();
            IsRunningFromPreviewPane = GetRunningFromPreviewPane();
            IsRunningFromTests = GetRunningFromTests();
            // Only the presence of the variable is checked, not its value.
            IsRunningFromCI = Environment.GetEnvironmentVariable("CI") != null;
        }

        private static bool GetRunningFromPreviewPane()
        {
            try
            {
                var args = Environment.GetCommandLineArgs();

                // Example: arguments containing -Embedding and neither /AUTOMATION nor
                // --parentProcessId give true; adding /automation in any letter case gives false.
                return IsRunningEmbedded(args) && IsNotRunningFromIntegrationTests(args);
            }
            catch (Exception e)
            {
                Log.Warning("Could not determine if running from preview pane. Using default value (NOT running from preview pane).", e);
            }

            return false;
        }

        private static bool IsRunningEmbedded(IEnumerable<string> commandLineArgs)
        {
            return commandLineArgs.Contains("-Embedding");
        }

        private static bool IsNotRunningFromIntegrationTests(string[] commandLineArgs)
        {
            const string parentProcessCmdArg = "--parentProcessId";
            const string automationCmdArg = "/AUTOMATION";
            // /AUTOMATION is matched ignoring case, while --parentProcessId must match exactly.
            return !commandLineArgs.Any(arg => string.Equals(arg, automationCmdArg, StringComparison.InvariantCultureIgnoreCase)) && !commandLineArgs.Contains(parentProcessCmdArg);
        }

        private static bool GetRunningFromTests()
        {
            try
            {
                // GetDebug returns false, so this short-circuits to false before any app domain or
                // parent-process check.
                return Debug && !IsRunningFromPreviewPane && AppDomain.CurrentDomain.FriendlyName != SupportExeAppDomain
                       && AppDomain.CurrentDomain.FriendlyName != ExcelCleanAppDomain &&
                       (!AppDomain.CurrentDomain.FriendlyName.ContainsWithStringComparison("vsto", StringComparison.OrdinalIgnoreCase) || ParentProcessIsSvcHost());
            }
            catch (Exception e)
            {
                Log.Warning("Could not determine if running from tests. Using default value (NOT running from tests).", e);
            }

            return false;
        }

        private static bool ParentProcessIsSvcHost()
        {
            return string.Equals(ParentProcessUtilities.GetParentProcess().ProcessName, "svchost", StringComparison.OrdinalIgnoreCase);
        }

        private static bool GetDebug()
        {
            return false;
        }
    }
}
