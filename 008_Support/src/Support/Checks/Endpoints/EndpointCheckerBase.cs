/*
 * Shared logic for endpoint checks. Subclasses supply a name, a tooltip and one async request;
 * PerformCheck runs that request synchronously and grades the HTTP status.
 */
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Helpers;
using DalmeLor;

namespace Support.Checks.Endpoints
{
	abstract class EndpointCheckerBase : CheckBase
	{
		protected EndpointCheckerBase(ILogger logger, string name, string tooltip) : base(logger)
		{
			Name = name;
			Tooltip = tooltip;
		}

		public override string Name { get; }
		public override string Tooltip { get; }

		protected override CheckResult PerformCheck()
		{
			try
			{
				var response = AsyncHelper.RunAsyncMethodOnThreadpoolAndGetResult(SendRequestAndGetResponseAsync);
				// Format D prints the numeric status code, for example 404 rather than NotFound.
				_description = $"HTTP Code {response.StatusCode:D}";
				return response.IsSuccessStatusCode ? CheckResult.NoIssue : CheckResult.HasIssue;
			}
			catch
			{
				// Any failure, including a network exception from the request, gives HasIssue
				// rather than the base class's Error.
				_description = $"Could not reach " + Name;
				return CheckResult.HasIssue;
			}
		}

		protected abstract Task<HttpResponseMessage> SendRequestAndGetResponseAsync();
	}
}
