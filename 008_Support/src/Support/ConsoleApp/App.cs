/*
 * Console entry point for support tasks. Run parses the command-line options. If parsing succeeds
 * and a storage name is given, it syncs a library with Azure storage. Otherwise it handles
 * elevation, then optionally resets registry keys and installs the reactivation service. The
 * console wrapper serves as both the output and the logger, and the parser's help goes to its
 * error stream.
 */
using System;
using System.IO;
using System.Linq;
using CommandLine;
using LorviLin.Common.AzureSync;
using LorviLin.Common.Helpers;
using LorviLin.Common.Processes;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace Support.ConsoleApp
{
	class App
	{
		private readonly ConsoleWrapper _console;
		private readonly Parser _parser;

		public App(bool isSilent)
		{
			_console = new ConsoleWrapper(isSilent);
			// Help and parse errors go to the console's error writer, not to standard output.
			_parser = new Parser(parser => { parser.HelpWriter = _console.Error; });
		}

		public void Run(string[] args)
		{
			// WithParsed runs only when parsing succeeds. On bad arguments the parser writes help
			// and nothing else happens.
			_parser.ParseArguments<Options>(args)
				.WithParsed(Run);
		}

		void Run(Options options)
		{
			_console.WriteLine("----------------------------------------");
			_console.WriteLine($"LorviLin Support Application Started");
			_console.WriteLine("----------------------------------------");
			_console.WriteLine();

			// Storage sync excludes everything else: it skips the elevation prompt, the key reset,
			// the service install and the closing banner.
			if (!string.IsNullOrEmpty(options.StorageName))
			{
				SynchronizeLibraryWithAzure(options);
				return;
			}

			var userIsAdmin = CurrentProcess.ProcessIsRunningAsAdmin();
			if (userIsAdmin)
			{
				_console.WriteLine("Running with administrator privileges.");
			}

			// A non-admin process always asks, whatever the options. On yes, FormatCommandLine
			// serializes the same options again for the elevated run, and this instance stops.
			if (!userIsAdmin && UserWantsToRestart())
			{
				ElevatedRunLauncher.RunElevated(_parser.FormatCommandLine(options));
				return;
			}

			if (options.ResetRegistryKeys)
			{
				// This is reached only when the user declined to restart, so the reset is refused
				// rather than attempted without rights.
				if (!userIsAdmin)
				{
					_console.WriteLine("Please run the cmd as administrator.");
					return;
				}

				ResetKeys();
			}

			if (options.InstallReactivationService)
			{
				// Runs whether or not the process is elevated; the admin flag only adds a warning
				// afterwards.
				InstallReactivationService(userIsAdmin);
			}

			_console.WriteLine();
			_console.WriteLine("----------------------------------------");
			_console.WriteLine($"LorviLin Support Application Stopped");
			_console.WriteLine("----------------------------------------");
		}

		private bool UserWantsToRestart()
		{
			// Loops until Y or N is pressed, in either case. Any other key repeats the prompt.
			while (true)
			{
				_console.WriteLine("Administrator rights are needed to reset some keys.");
				_console.WriteLine("Do you want to restart with administrator privileges? y/n");
				var input = _console.ReadKey();
				_console.WriteLine();
				switch (input.KeyChar.ToString().ToUpperInvariant())
				{
					case "Y":
						return true;
					case "N":
						return false;
				}
				_console.WriteLine("Please answer with Y or N");
				_console.WriteLine();
			}
		}

		private void InstallReactivationService(bool userIsAdmin)
		{
			var result = Reactivation.LorviLinReactivation.InstallReactivationService(_console);

			_console.WriteLine($"Install reactivation Service terminated with result: {result.ToString()}");
			if (!userIsAdmin)
			{
				_console.WriteLine("Please consider running as administrator to make sure you have sufficient rights");
			}
		}

		private void ResetKeys()
		{
			var fixedKeys = Reactivation.LorviLinReactivation.ResetKeys(LorviLinRegistryKeysFinder.FindAllLorviLinRegistryKeys());

			// The first key follows a line break and a space; the rest are joined by bare line
			// breaks. For A and B the output is the heading, then " A", then "B".
			if (fixedKeys.Any())
			{
				_console.WriteLine("The following keys were fixed:\n " + string.Join("\n", fixedKeys));
			}
			else
			{
				_console.WriteLine($"No key was fixed");
				_console.WriteLine("(unless stated otherwise, it means that no invalid key was found)");
			}
		}

		private void SynchronizeLibraryWithAzure(Options options)
		{
			_console.WriteLine("Synchronizing with Azure Storage");
			_console.WriteLine();
			var synchronizer = new Synchronizer(GetConnectedBlobContainer(options), GetLocalRootDirectory(options.LocalLibraryName));
			synchronizer.Synchronize();
			_console.WriteLine("Synchronization finished");
		}

		private static IIndexedBlobContainerWrapper GetConnectedBlobContainer(Options options)
		{
			var blobContainer = new IndexedBlobContainerWrapper(options.StorageName, options.DistantLibraryName);
			// Connect's result only chooses the message. If it fails, the unconnected container is
			// still returned and used, which the message calls a local sync. This writes to
			// Console directly, not through the wrapper.
			Console.WriteLine(blobContainer.Connect(options.Key) ? "Admin Sync - Connected to Azure Storage" : "Local Sync - Not Connected to Azure Storage");
			return blobContainer;
		}

		private static DirectoryInfo GetLocalRootDirectory(string localLibraryName)
		{
			// Uses the first install path found. With no install, First throws
			// InvalidOperationException.
			return new DirectoryInfo(Path.Combine(InstallPathHelper.GetInstallPaths().First(), localLibraryName));
		}
	}
}
