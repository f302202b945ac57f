using System.Collections.Generic;
using System.Net;
using System.Threading.Tasks;
using Support.Checks;
using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // "Test endpoints" reaches the licensing, auto-update and stats services, here at the Local
    // target: a service that answers with an error, and one that answers OK.
    public class EndpointsTests
    {
        [Fact]
        public void EachEndpointIsReachedAndJudgedByItsAnswer()
        {
            var requests = new List<string>();
            var status = HttpStatusCode.NotFound;
            var listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:5080/");
            listener.Start();
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    var context = listener.GetContext();
                    lock (requests)
                        requests.Add(context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath);
                    context.Response.StatusCode = (int)status;
                    context.Response.Close();
                }
            });
            try
            {
                using (var domain = new IsolatedDomain())
                {
                    Assert.Equal(new[] { CheckResult.HasIssue, CheckResult.HasIssue, CheckResult.HasIssue }, domain.InDomain.CheckEndpoints());
                    Assert.Equal(new[] { "POST /license/update", "GET /update", "POST /statistics/save" }, requests);

                    status = HttpStatusCode.OK;
                    Assert.Equal(new[] { CheckResult.NoIssue, CheckResult.NoIssue, CheckResult.NoIssue }, domain.InDomain.CheckEndpoints());
                }
            }
            finally
            {
                listener.Close();
            }
        }
    }
}
