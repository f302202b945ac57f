/*
 * Resets registry keys, and installs, repairs or starts a Windows service whose executable lives
 * in the service folder. InstallReactivationService picks exactly one outcome: the executable is
 * missing; a fresh install and start; a reinstall after killing its processes when the status
 * cannot be read; a start when the service is stopped; or no change when it is running. It returns
 * that outcome as an enum value for the caller to print.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Collections;
using System.Collections.Generic;
using System.Configuration.Install;
using LorviLin.Common.SystemInformation.VSTOKeys;
using LorviLin.Common.Config;
using LorviLin.Common.Helpers;
using DalmeLor;

namespace Support.Reactivation
{
	class LorviLinReactivation
	{
		/// <summary>
		/// Serves as both the service name in the service control manager and the process name to
		/// kill, so the two must match.
		/// </summary>
		const string ServiceName = "DalmeLor";
		public enum InstallReactivationServiceResult
		{
			ServiceExeNotFound,
			InstalledAndStarted,
			Started,
			ReInstalled,
			AlreadyRunning
		}

		public static List<string> ResetKeys(IEnumerable<RegistryKey> keys)
		{
			// Applies FixKeyIfNeeded to every key. The list the helper returns is what the console
			// prints as fixed keys.
			return RegistryKeysHelper.ApplyOnKeys(key => key.FixKeyIfNeeded(), keys);
		}

		public static InstallReactivationServiceResult InstallReactivationService(ILogger logger)
		{
			string servicePath = PathHelper.Combine(FileSystem.LorviLinServiceFolder, "DalmeLor.exe");
			if (!File.Exists(servicePath))
			{
				return InstallReactivationServiceResult.ServiceExeNotFound;
			}

			// If the service does not exist in the SCM, install it and start it.
			if (ServiceController.GetServices().All(s => s.ServiceName != ServiceName))
			{
				CreateAndStartService(servicePath, logger);
				return InstallReactivationServiceResult.InstalledAndStarted;
			}

			// Created only after the service is confirmed to exist in the service list.
			var monitoringService = new ServiceController(ServiceName);
			var serviceStatus = TryGetStatus(monitoringService, logger);

			// If the service exists but is in an invalid state, kill the processes and reinstall
			if (!serviceStatus.HasValue)
			{
				ReInstallService(logger, servicePath);
				return InstallReactivationServiceResult.ReInstalled;
			}

			// If the service is already running, don't change it's state
			if (monitoringService.Status != ServiceControllerStatus.Running)
			{
				monitoringService.Start();
				return InstallReactivationServiceResult.Started;
			}
			return InstallReactivationServiceResult.AlreadyRunning;
		}

		static void CreateAndStartService(string path, ILogger logger)
		{
			logger.Log($"Create and start {ServiceName} service. Start.");
			using (AssemblyInstaller installer = new AssemblyInstaller())
			{
				installer.Path = path;
				// A fresh install context with an empty saved-state table. Install and then Commit
				// on the same table complete the install in one pass.
				installer.UseNewContext = true;
				var savedState = new Hashtable();
				installer.Install(savedState);
				installer.Commit(savedState);
			}

			using (var service = new ServiceController(ServiceName))
			{
				// Start only issues the request and does not wait, so the service may still be
				// StartPending when this returns.
				service.Start();
			}
			logger.Log($"Create and start {ServiceName} service. End.");
		}

		static ServiceControllerStatus? TryGetStatus(ServiceController service, ILogger logger)
		{
			// Getting service.Status is likely to throw an exception if the service is in an invalid state
			try
			{
				return service.Status;
			}
			catch
			{
				logger.Log($"Service {ServiceName} is in an invalid state");
			}

			// Null tells the caller that the status could not be read, which leads to a reinstall.
			return null;
		}

		static void ReInstallService(ILogger logger, string servicePath)
		{
			logger.Log($"{ServiceName} is in a corrupted state. Kill all of its processes and reinstall.");
			// Each process is killed and then waited on, so none is still running when the install
			// begins.
			KillMonitoringServiceProcesses();
			CreateAndStartService(servicePath, logger);
		}

		static void KillMonitoringServiceProcesses()
		{
			foreach (Process process in Process.GetProcessesByName(ServiceName))
			{
				process.Kill();
				process.WaitForExit();
			}
		}
	}
}
