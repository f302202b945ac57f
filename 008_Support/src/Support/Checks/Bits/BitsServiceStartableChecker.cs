/*
 * Reports whether the BITS service can be started. On failure it says whose rights fell short and
 * which features stop working.
 */
using LorviLin.Common.Bits;
using LorviLin.Common.Processes;
using DalmeLor;

namespace Support.Checks.Bits
{
	public class BitsServiceStartableChecker : CheckBase
	{
		public override string Name => "BITS Service";

		public override string Tooltip => "Checks that the BITS Service can be started.";

		public BitsServiceStartableChecker(ILogger logger = null) : base(logger)
		{

		}

		protected override CheckResult PerformCheck()
		{
			if (BitsService.StartBits())
			{
				_description = "BITS service status: OK";
				return CheckResult.NoIssue;
			}

			// The wording depends on elevation. As admin the failure is put on the service itself;
			// otherwise it is put on the process user's rights, naming that user.
			_description = CurrentProcess.ProcessIsRunningAsAdmin() ?
				"The BITS service cannot be started (even as an admin)." :
				"User " + Context.ProcessUserName + " cannot start BITS Service";

			_description += "\n";
			_description += "If LorviLin cannot use BITS, customization sharing and auto-update will not work properly.";
			return CheckResult.HasIssue;
		}
	}
}
