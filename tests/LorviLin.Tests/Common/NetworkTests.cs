using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.Network.WebRequest;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class NetworkTests
    {
        private class HeaderInterceptor : HttpInterceptor
        {
            public override Task OnBeforeRequestSentAsync(HttpRequestMessage message)
            {
                message.Headers.Add("X-Test", "intercepted");
                return base.OnBeforeRequestSentAsync(message);
            }
        }

        [Fact]
        public void TheLocalEnvironmentPointsEveryServiceAtThisMachine()
        {
            var previous = EndPoints.TargetEnvironment;
            try
            {
                EndPoints.TargetEnvironment = TargetEnvironment.Local;
                Assert.StartsWith(EndPoints.LocalAddress + "/", EndPoints.StatisticsSaveAddress);
                Assert.StartsWith(EndPoints.LocalAddress + "/", EndPoints.UpdateApiEndPoint("a b", 2, "cert", true));
                EndPoints.TargetEnvironment = TargetEnvironment.Testing;
                Assert.StartsWith("https://testing-", EndPoints.AutomaticUpdateLicenseAddress);
            }
            finally
            {
                EndPoints.TargetEnvironment = previous;
            }
        }

        [Fact]
        public async Task ARequestCarriesTheTokenAndInterceptorHeadersAndAFailureStatusThrows()
        {
            var url = DownloadAndLibraryTests.FreeLocalUrl();
            var received = new List<string>();
            using (var server = new HttpListener())
            {
                server.Prefixes.Add(url);
                server.Start();
                var serving = Task.Run(async () =>
                {
                    for (var i = 0; i < 2; i++)
                    {
                        var context = await server.GetContextAsync();
                        received.Add($"{context.Request.Headers["Authorization"]}|{context.Request.Headers["X-Test"]}|{new StreamReader(context.Request.InputStream).ReadToEnd()}");
                        context.Response.StatusCode = context.Request.Url.AbsolutePath == "/missing" ? 404 : 200;
                        var answer = Encoding.UTF8.GetBytes("ok");
                        context.Response.OutputStream.Write(answer, 0, answer.Length);
                        context.Response.Close();
                    }
                });
                var client = new HttpClientWrapper(new[] { new HeaderInterceptor() }) { BearerToken = "token" };

                Assert.Equal("ok", await client.DoPostRequestAndReadResponseOrThrowAsync(url + "save", "application/json", "{}"));
                await Assert.ThrowsAsync<HttpRequestException>(() => client.DoGetRequestAndReadResponseOrThrowAsync(url + "missing", null));
                await serving;
            }
            Assert.Equal(new[] { "Bearer token|intercepted|{}", "Bearer token|intercepted|" }, received);
        }
    }
}
