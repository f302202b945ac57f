/*
 * Holds one fixed sample user record that the endpoint checks send in place of the real user's
 * details.
 */
using LorviLin.Engine.Tools;
using LorviLin.Engine.Tools.Licensing;

namespace Support.Checks.Endpoints
{
	static class EndpointsTestToolbox
	{
		/// <summary>
		/// Built once, when the class is first used, and shared by every endpoint checker.
		/// </summary>
		internal static readonly UserInfo UserInfo = new UserInfo
		{
			CodeClient = "Aut02499",
			CodeMachine = "YiqtStYs5GxLIdiKis8H5A==",
			ComputerName = "TEST-WKS-05",
			Mail = "default-user@automated-testing.example",
			MailOrigin = EmailOrigin.FromLicense,
			OfficeVersion = "16.0",
			OSDomain = "ENTREPRISE",
			OSUser = "testuser",
			OSVersion = "10.0.16299.0 64 bit",
			LorviLinVersion = "6.0.0.1"
		};
	}
}
