/*
 * Tests each install folder for write access by creating a probe file and deleting it, and writes
 * one line per folder. A missing install, a missing folder or a failed write gives HasIssue. If
 * any folder was not writable, a closing note about installer permissions is added. Access is
 * decided by the probe's outcome, not by reading ACLs.
 */
using System;
using System.IO;
using System.Text;
using LorviLin.Common.FileIO;
using LorviLin.Common.Helpers;
using Support.UI.ViewModels;

namespace Support.Checks.InstallFolderPermissions
{
	public class InstallFolderPermissionsChecker : CheckBase
	{
		public override string Name => "Install folder permissions";
		public override string Tooltip => "Checks that user has write access for updates on LorviLin install folder.";

		public InstallFolderPermissionsChecker(UILogger logger = null) : base(logger)
		{

		}

		protected override CheckResult PerformCheck()
		{
			var installPaths = InstallPathHelper.GetInstallPaths();
			var checkResult = CheckResult.NoIssue;

			var sb = new StringBuilder();

			// With no install paths there is nothing to probe, so the check returns early.
			if (installPaths.Length == 0)
			{
				sb.AppendLine("LorviLin is not installed.");
				_description = sb.ToString().TrimEnd();
				return CheckResult.HasIssue;
			}

			Log($"{installPaths.Length} installation path(s) found");
			var isPrivilegeEscalationNeeded = false;

			// Every path is checked even after a failure, so the description lists all folders.
			// For two paths where only the second is not writable, the text holds one OK line, one
			// failure line and the note.
			foreach (var path in installPaths)
			{
				if (!Directory.Exists(path))
				{
					sb.AppendLine("Folder does not exist: " + path);
					checkResult = CheckResult.HasIssue;
				}
				else
				{
					var hasPermissions = HasPermissionsOnFolder(path);
					if (hasPermissions)
					{
						sb.AppendLine("Permissions OK for " + path);
					}
					else
					{
						sb.AppendLine("No write permission for " + path);
						isPrivilegeEscalationNeeded = true;
						checkResult = CheckResult.HasIssue;
					}
				}
			}

			if (isPrivilegeEscalationNeeded)
			{
				sb.AppendLine("Installer should have granted permissions to everyone on install folder. As it is, LorviLin auto-update will not function properly.");
			}

			// Unlike the early return, this text keeps its trailing newline.
			_description = sb.ToString();
			return checkResult;
		}

		private bool HasPermissionsOnFolder(string folderPath)
		{
			// The probe file has a fixed name. CreateNew makes the write fail if a file with that
			// name already exists, and that failure also counts as no permission.
			var testFilePath = Path.Combine(folderPath, "check_admin_permissions");
			try
			{
				Log($"Attempt to create file {testFilePath}");
				using (var fileStream = new FileStream(testFilePath,
					FileMode.CreateNew, FileAccess.Write))
				{
					fileStream.WriteByte(0xff);
				}
				Log("Write attempt successful, delete file");
				FileDeleter.SaferDelete(testFilePath);
				return true;
			}
			catch (Exception e)
			{
				// Only the exception's type is logged.
				Log($"Exception caught: {e.GetType()}");
				return false;
			}
		}
	}
}
