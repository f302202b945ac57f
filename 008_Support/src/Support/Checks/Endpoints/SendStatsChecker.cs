/*
 * Probes the statistics endpoint by posting a stats payload built from an empty file list and the
 * sample user's mail and client code.
 */
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Stats.Processing;
using DalmeLor;

namespace Support.Checks.Endpoints
{
	class SendStatsChecker : EndpointCheckerBase
	{
		public SendStatsChecker(ILogger logger) 
			: base(logger, "Stats Endpoint", "Try to reach stats endpoint")
		{
		}

		protected override async Task<HttpResponseMessage> SendRequestAndGetResponseAsync()
		{
			var userInfo = EndpointsTestToolbox.UserInfo;
			var content = StatsSender.GetContentToSend(new FileInfo[0], userInfo.Mail, userInfo.CodeClient, true);
			var address = EndPoints.StatisticsSaveAddress;
			// The await sits inside the using block, so the client is disposed only after the post
			// has completed.
			using (var client = new HttpClient())
			{
				return await client.PostAsync(address, content);
			}
		}
	}
}
