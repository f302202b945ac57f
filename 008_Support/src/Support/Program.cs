/*
 * Chooses the run mode from the raw arguments: "-h" resets every key returned by
 * FindAllLorviLinRegistryKeys and exits, any other argument runs the console app with all
 * arguments, and no arguments enables TLS 1.2 and opens the WPF window.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using CommandLine;
using Support.Reactivation;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Common.SystemInformation.VSTOKeys;


namespace Support
{
    internal static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            // Checked before the general case, so "-h" together with other arguments never reaches
            // the console app.
            if (args != null && args.Contains("-h"))
            {
                LorviLinReactivation.ResetKeys(LorviLinRegistryKeysFinder.FindAllLorviLinRegistryKeys());
                return;
            }
            if (args != null && args.Length > 0)
            {
                var silent = args.Contains("--silent");
                var app = new ConsoleApp.App(silent);
                app.Run(args);
            }
            else
            {
                Tls12Support.EnableTls12Support();
                RunWindow();
            }
        }

        // A method of its own, so that the console mode loads no WPF assembly (Mono has none).
        [MethodImpl(MethodImplOptions.NoInlining)]
        static void RunWindow()
        {
            var app = new UI.App();
            app.Run();
        }
    }
}
