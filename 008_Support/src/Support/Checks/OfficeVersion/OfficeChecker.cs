/*
 * Decides whether the installed Office build meets the minimum that the running app version needs.
 * PerformCheck maps the yes/no answer to a result and a description. If either version cannot be
 * read or parsed, the code throws, and CheckBase turns that into an Error result with the generic
 * text.
 */
using System;
using LorviLin.Common.Helpers;
using LorviLin.Common.SystemInformation;
using Support.UI.ViewModels;

namespace Support.Checks.OfficeVersion
{
	public class OfficeChecker : CheckBase
	{
		public override string Name => "Office Version";
		public override string Tooltip => "Checks that the Office version is compatible with the current LorviLin version.";

		public OfficeChecker(UILogger logger = null) : base(logger)
		{

		}

		protected override CheckResult PerformCheck()
		{
			var officeVersionIsOk = AreOfficeAndLorviLinVersionsCompatible();
			_description = officeVersionIsOk ? "LorviLin compatible with Office version" : "LorviLin not compatible with Office version";
			return officeVersionIsOk ? CheckResult.NoIssue : CheckResult.HasIssue;
		}

		private bool AreOfficeAndLorviLinVersionsCompatible()
		{
			var lorviLinVersion = VersionHelper.GetCurrentVersion();
			var detailedOfficeVersion = OfficeVersionFinder.GetDetailedOfficeVersion();
			// An unknown version is raised as an exception rather than HasIssue, so the user sees
			// the generic error text.
			if (lorviLinVersion == null || detailedOfficeVersion == null)
			{
				throw new Exception("Unable to identify LorviLin or Office version.");
			}

			Version officeVersionAsVersion;
			// Version.TryParse needs two to four numeric parts, as in 16.0.4266.1001. A bare 16
			// fails here.
			if (!Version.TryParse(detailedOfficeVersion, out officeVersionAsVersion))
			{
				throw new Exception($"Unable to identify Office version {detailedOfficeVersion}.");
			}

			Log($"Current LorviLin version is {lorviLinVersion}");
			Log($"Current Office version is {detailedOfficeVersion}");
			return AreVersionsCompatible(lorviLinVersion, officeVersionAsVersion);
		}

		/// <summary>
		/// LorviLin below 5.1.5 needs Office at least 12.0.6607.1000, and later versions need at
		/// least 14.0.6023.1000. For example, LorviLin 5.1.4 with Office 12.0.6607.1000 passes, but
		/// 5.1.5 with the same Office fails.
		/// </summary>
		internal bool AreVersionsCompatible(Version lorvilinVersion, Version installedOfficeVersion)
		{
			var minRequiredOfficeVersion2007 = new Version("12.0.6607.1000");
			var minRequiredOfficeVersion2010 = new Version("14.0.6023.1000");
			var lastVersionRequiring2007 = new Version("5.1.5");
			if (lorvilinVersion < lastVersionRequiring2007)
			{
				Log($"Required Office version is 2007 SP3 ({minRequiredOfficeVersion2007})");
				return installedOfficeVersion >= minRequiredOfficeVersion2007;
			}

			Log($"Required Office version is 2010 SP1 ({minRequiredOfficeVersion2010})");
			return installedOfficeVersion >= minRequiredOfficeVersion2010;

		}
	}
}
