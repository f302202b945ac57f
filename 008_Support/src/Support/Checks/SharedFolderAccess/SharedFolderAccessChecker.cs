/*
 * Verifies that the configured repository folder can be reached with the rights the user's license
 * role implies. It reads the path from the effective account settings. It stops with HasIssue if
 * the path cannot be read, is empty or does not exist. It then asks the feature manager whether
 * the user is an admin or integrator: those users need read and write access, others only read
 * access. Each outcome sets the description and logs it.
 */
using System;
using System.IO;
using LorviLin.Common.Extensions;
using LorviLin.Engine.Tools.Licensing;
using Support.UI.ViewModels;

namespace Support.Checks.SharedFolderAccess
{
	class SharedFolderAccessChecker : CheckBase
	{
		public override string Name => "Shared folder access";
		public override string Tooltip => "Checks that the user has access rights corresponding to their license";

		public SharedFolderAccessChecker(DalmeLor.ILogger logger) : base(logger)
		{

		}

		protected override CheckResult PerformCheck()
		{
			string sharedFolderPath;
			// Reading the settings can throw. The exception is turned into HasIssue here instead
			// of reaching CheckBase's Error path.
			try
			{
				sharedFolderPath = LorviLin.Engine.Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath;
			}
			catch (Exception e)
			{
				_description = "Failed to retrieve repository path";
				Log(_description + ": " + e.Message);
				return CheckResult.HasIssue;
			}
			if (string.IsNullOrEmpty(sharedFolderPath))
			{
				_description = "Cannot get repository path path";
				Log(_description);
				return CheckResult.HasIssue;
			}

			Log($"Repository path: {sharedFolderPath}");

			if (!Directory.Exists(sharedFolderPath))
			{
				_description = "Repository path not found";
				Log(_description);
				return CheckResult.HasIssue;
			}

			return IsUserAdmin() ? CheckAdminAccessRights(sharedFolderPath) : CheckNotAdminUserAccessRights(sharedFolderPath);
		}

		private static bool IsUserAdmin()
		{
			return FeatureManager.GetInstance().IsAdminOrIntegrator();
		}

		private CheckResult CheckNotAdminUserAccessRights(string sharedFolderPath)
		{
			if (!HasReadAccessToFolder(sharedFolderPath))
			{
				_description = "User has no read access to " + sharedFolderPath;
				Log(_description);
				return CheckResult.HasIssue;
			}
			_description = "User has read access to " + sharedFolderPath;
			Log(_description);
			return CheckResult.NoIssue;
		}

		private CheckResult CheckAdminAccessRights(string repositoryPath)
		{
			// Write access is computed before read access is tested. When both fail, the read
			// failure is the one reported.
			var repositoryPathHasWriteAccess = HasWriteAccessToFolder(repositoryPath);
			if (!HasReadAccessToFolder(repositoryPath))
			{
				_description = "User is admin but has no read access to " + repositoryPath;
				Log(_description);
				return CheckResult.HasIssue;
			}

			if (!repositoryPathHasWriteAccess)
			{
				_description = "User is admin but has no write access to " + repositoryPath;
				Log(_description);
				return CheckResult.HasIssue;
			}

			_description = "User is admin and has read and write access to " + repositoryPath;
			Log(_description);
			return CheckResult.NoIssue;
		}

		private static bool HasWriteAccessToFolder(string folderPath)
		{
			// The result is the negation of the directory's IsReadOnly extension; no file is
			// written.
			return !new DirectoryInfo(folderPath).IsReadOnly();
		}

		private static bool HasReadAccessToFolder(string folderPath)
		{
			var directoryInfo = new DirectoryInfo(folderPath);
			try
			{
				// Listing subdirectories is the probe. Success means readable; any exception, such
				// as access denied or a folder that has vanished, means not readable.
				directoryInfo.GetDirectories();
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}
	}
}
