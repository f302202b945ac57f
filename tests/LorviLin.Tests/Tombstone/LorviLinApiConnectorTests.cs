using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Services;
using Xunit;

namespace LorviLin.Tests.Tombstone
{
    /// <summary>
    /// A content source on the customer's content web service, answered by a server on this
    /// machine that the source's own address points at.
    /// </summary>
    public class LorviLinApiConnectorTests
    {
        [Fact]
        public async Task ReadsFieldsAndSearchesFromTheService()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            var requests = new List<string>();
            using (var server = new HttpListener())
            {
                server.Prefixes.Add($"http://localhost:{port}/");
                server.Start();
                var serving = Task.Run(async () =>
                {
                    for (var i = 0; i < 2; i++)
                    {
                        var context = await server.GetContextAsync();
                        string body;
                        using (var reader = new StreamReader(context.Request.InputStream))
                        {
                            body = await reader.ReadToEndAsync();
                        }
                        requests.Add(context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery + " " + body);
                        var answer = context.Request.Url.AbsolutePath.EndsWith("/schema")
                            ? "[{\"Name\":\"Title\",\"FriendlyName\":\"Title\",\"Type\":\"Text\",\"IsFilterable\":true}]"
                            : "{\"Results\":[{\"Id\":\"7\",\"LastModificationDate\":\"2024-01-01T00:00:00\",\"Metadata\":{\"Title\":\"Alpha deal\"}}],\"Total\":1,\"Limit\":5}";
                        var bytes = Encoding.UTF8.GetBytes(answer);
                        context.Response.ContentType = "application/json";
                        await context.Response.OutputStream.WriteAsync(bytes, 0, bytes.Length);
                        context.Response.Close();
                    }
                });

                var source = ContentProviderFactory.CreateFromContentSource(new ContentSource { Url = $"http://localhost:{port}/api/deals" }).Build(false, null);
                Assert.Equal("Title", (await source.GetOrderedFieldsAsync()).Single().Name);
                var results = await source.GetContentResultsAsync(null, "alpha", 5);
                await serving;

                Assert.Equal(1, results.Total);
                Assert.Equal("7", results.Results.Single().Id.Id);
                Assert.Equal("Alpha deal", results.Results.Single().Metadata["Title"]);
                Assert.StartsWith("GET /api/deals/schema", requests[0]);
                Assert.StartsWith("POST /api/deals/search?query=alpha&limit=5 {}", requests[1]);
            }
        }
    }
}
