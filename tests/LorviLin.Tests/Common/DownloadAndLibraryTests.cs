using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using LorviLin.Common.Authentication;
using LorviLin.Common.Bits;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.SharePoint.Authentication;
using LorviLin.Common.SharePoint.DocumentLibrary;
using SharpBits.Base;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class DownloadAndLibraryTests : IDisposable
    {
        private readonly DirectoryInfo _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()));

        public void Dispose()
        {
            _folder.Delete(true);
        }

        private class Processor : DownloadJobStateProcessorBase
        {
            public readonly List<string> Completed = new List<string>();

            protected override void AfterComplete(BitsJobAdapter job)
            {
                Completed.Add(job.LocalFileName);
            }
        }

        internal static string FreeLocalUrl()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return $"http://localhost:{port}/";
        }

        private static HttpListener ServeOnce(byte[] content, out string url)
        {
            url = FreeLocalUrl();
            var http = new HttpListener();
            http.Prefixes.Add(url);
            http.Start();
            Task.Run(async () =>
            {
                var context = await http.GetContextAsync();
                context.Response.ContentLength64 = content.Length;
                await context.Response.OutputStream.WriteAsync(content, 0, content.Length);
                context.Response.Close();
            });
            return http;
        }

        [Fact]
        public void ABackgroundDownloadIsCompletedIntoItsLocalFile()
        {
            var content = Encoding.UTF8.GetBytes("new version");
            using (var server = ServeOnce(content, out var url))
            using (var manager = new LorvilinBitsManager(new Processor(), "LorviLinTests-" + Guid.NewGuid()))
            {
                var localFile = Path.Combine(_folder.FullName, "update.zip");
                var job = manager.CreateJob(JobType.Download);
                job.AddFile(url + "update.zip", localFile);
                job.Resume();
                for (var i = 0; i < 100 && job.State != JobState.Transferred; i++)
                {
                    Thread.Sleep(100);
                }

                var processor = new Processor();
                new LorvilinBitsManager(processor, "other").ProcessJob(job);

                Assert.Equal(new[] { localFile }, processor.Completed);
                Assert.Equal(content, File.ReadAllBytes(localFile));
                Assert.Empty(manager.Jobs());
            }
        }

        [Fact]
        public void AFileUploadedToALibraryIsFoundRenamedAndTagged()
        {
            Environment.SetEnvironmentVariable("LORVILIN_SHAREPOINT_ROOT", _folder.FullName);
            Directory.CreateDirectory(Path.Combine(_folder.FullName, "intranet", "sites", "team", "Docs"));
            var factory = new SharePointContextFactory(new InteractiveAuthenticationBehavior(), new ActiveDirectoryAppConfig("common", "app", "https://vendor.example/"));
            var library = new SharePointDocumentLibraryWrapper(factory.BuildForLibrary("http://intranet/sites/team/Docs".ToStructuredPath(), PathType.SharePointOnPremises));

            library.AddFolder("Decks", new UrlLikePath(""));
            library.UploadFile(new UrlLikePath("Decks/a.pptx"), "slides".ToStream());
            var found = library.FilesAtAllLevelsByExtensions(new[] { ".pptx" }).Single();
            Assert.Equal("a.pptx", found.Name);
            Assert.Equal("http://intranet/sites/team/Docs/Decks/a.pptx", found.Path);
            Assert.Equal("slides", found.GetFileContent());

            found.TrySetValue("lorvilin", "tagged");
            found.Rename("b.pptx");
            var renamed = library.GetFileOrNothing(new UrlLikePath("Decks/b.pptx"));
            Assert.Equal("tagged", renamed.TryGetValue("lorvilin"));
            Assert.Null(library.GetFileOrNothing(new UrlLikePath("Decks/a.pptx")));
            Assert.Equal("Decks", library.FoldersAtAllLevels().Single().Path.FileOrFolderName);
        }
    }
}
