/*
 * Checks two prerequisites, a minimum .NET Framework release and an Office tools runtime with a
 * required feature, and writes one line for each. Both are checked in turn, so the text always
 * covers both. Either one missing gives HasIssue.
 */
using System;
using System.Text;
using LorviLin.Common.SystemInformation;
using Support.UI.ViewModels;

namespace Support.Checks.Prerequisites
{
	public class PrerequisitesChecker : CheckBase
	{
		public override string Name => "Prerequisites";
		public override string Tooltip => "Checks that prerequisites for LorviLin are installed.";
		/// <summary>
		/// Minimum major version of the Office tools runtime, passed to the version finder.
		/// </summary>
		const int MinVstoVersion = 10;
		const int MinDotnetRelease = 378389;  // .NET 4.5
		/// <summary>
		/// Every feature listed here is passed to the finder together with the minimum version.
		/// </summary>
		readonly string[] _requiredVstoFeatures = { "VSTORFeature_CLR40" };  // .NET Framework 4

		public PrerequisitesChecker(UILogger logger = null) : base(logger)
		{
		}

		protected override CheckResult PerformCheck()
		{
			// Starts at NoIssue and can only change to HasIssue, so one missing prerequisite fails
			// the check.
			var result = CheckResult.NoIssue;
			var detailsBuilder = new StringBuilder();

			if (IsDotNetInstalled())
			{
				detailsBuilder.AppendLine($"- .NET > 4.5 is available");
			}
			else
			{
				result = CheckResult.HasIssue;
				detailsBuilder.AppendLine($"- .NET is missing or older than 4.5");
			}

			if (IsVstoInstalled())
			{
				detailsBuilder.AppendLine($"- Visual Studio Office Tools 10 is installed");
			}
			else
			{
				result = CheckResult.HasIssue;
				detailsBuilder.AppendLine($"- Visual Studio Office Tools 10 is missing, please install it from:{Environment.NewLine}https://www.microsoft.com/en-US/download/confirmation.aspx?id=48217");
			}

			// TrimEnd removes the line break left by the last AppendLine.
			_description = detailsBuilder.ToString().TrimEnd();
			return result;
		}

		private bool IsDotNetInstalled()
		{
			return DotNetVersionFinder.IsDotNetInstalledWithMinRelease(MinDotnetRelease);
		}

		private bool IsVstoInstalled()
		{
			return VstoVersionFinder.IsVstoIstalledWithMinVersionAndFeatures(MinVstoVersion, _requiredVstoFeatures);
		}
	}
}
