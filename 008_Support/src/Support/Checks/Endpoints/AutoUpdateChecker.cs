/*
 * Probes the auto-update endpoint with a GET built for the shared sample user. The base class
 * turns the response status into the check result.
 */
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Engine.Tools.AutoUpdate.WebUpdate;
using DalmeLor;

namespace Support.Checks.Endpoints
{
	class AutoUpdateChecker : EndpointCheckerBase
	{
		public AutoUpdateChecker(ILogger logger)
			: base(logger, "Autoupdate Endpoint", "Try to reach autoupdate endpoint")
		{
		}

		protected override async Task<HttpResponseMessage> SendRequestAndGetResponseAsync()
		{
			var uri = WebUpdateRequester.PrepareUri(EndpointsTestToolbox.UserInfo, 2, "", true);
			return await new HttpClient().GetAsync(uri);
		}
	}
}
