/*
 * Lists the install paths found and passes only when there is exactly one; zero or several give
 * HasIssue.
 */
using System.Text;
using LorviLin.Common.Helpers;
using Support.UI.ViewModels;

namespace Support.Checks.LorviLinInstallChecker
{
	public class LorviLinInstallChecker : CheckBase
	{
		public override string Name => "LorviLin Install";
		public override string Tooltip => "Checks that LorviLin is installed only once.";

		public LorviLinInstallChecker(UILogger logger = null) : base(logger)
		{

		}

		protected override CheckResult PerformCheck()
		{
			var installPaths = InstallPathHelper.GetInstallPaths();
			var installCount = installPaths.Length;
			StringBuilder sb = new StringBuilder();
			if (installCount == 0)
			{
				sb.AppendLine("LorviLin is not installed.");
			}
			if (installCount > 1)
			{
				sb.AppendLine("Multiple LorviLin versions are installed:");
			}
			// Paths are listed in every case. With two installs the text is the heading followed
			// by both paths; with none, only the not-installed line remains.
			foreach (var path in installPaths)
			{
				sb.AppendLine(path);
			}

			_description = sb.ToString().TrimEnd();
			return installCount == 1 ? CheckResult.NoIssue : CheckResult.HasIssue;
		}
	}
}
