/*
 * Starts a new instance of the running assembly with the runas verb, which asks Windows for
 * elevation.
 */
using System.Diagnostics;
using System.ComponentModel;
using System.Reflection;

namespace Support
{
    internal class ElevatedRunLauncher
    {
        public static bool RunElevated(string args)
        {
            var model = Assembly.GetExecutingAssembly().CodeBase;
            var info = new ProcessStartInfo
            {
                Verb = "runas",
                FileName = model,
                Arguments = args
            };

            // Process.Start throws Win32Exception when the elevation prompt is declined, and that
            // case is reported as false.
            try
            {
                Process.Start(info);
                return true;
            }
            catch (Win32Exception)
            {
                return false;
            }
        }

        public static void RunElevated(UI.App app)
        {
            // True means the elevated copy started, so this instance closes; after a refusal it
            // keeps running.
            var needsToShutDown = RunElevated("");
            if (needsToShutDown)
            {
                app.Shutdown();
            }
        }
    }
}
