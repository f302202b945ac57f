/*
 * Probes the licensing endpoint by posting the sample user's form-encoded license request. The
 * base class grades the returned status code.
 */
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Engine.Tools.Licensing.WebRequests;
using DalmeLor;

namespace Support.Checks.Endpoints
{
	class LicensingChecker : EndpointCheckerBase
	{
		public LicensingChecker(ILogger logger)
			: base(logger, "Licensing Endpoint", "Try to reach Licensing Endpoint")
		{
		}

		protected override async Task<HttpResponseMessage> SendRequestAndGetResponseAsync()
		{
			var parameters = UpdateLicenseEndpoint.ComputeRequestContent(EndpointsTestToolbox.UserInfo);
			var client = new HttpClientWrapper();
			// The target address comes from the endpoint configuration, so the check reaches the
			// same URL that configuration names.
			return await client.DoPostRequestAsync(EndPoints.AutomaticUpdateLicenseAddress, "application/x-www-form-urlencoded", parameters);
		}
	}
}
