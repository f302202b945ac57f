using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using LorviLin.Common;
using LorviLin.Common.Config;
using LorviLin.Common.Enums;
using LorviLin.Stats.Processing;
using LorviLin.Stats.Tracking;
using Newtonsoft.Json;
using Tools.Licensing;
using Xunit;

namespace LorviLin.Tests.Stats
{
    /// <summary>The statistics endpoint listens on the local address, which tests share one at a time.</summary>
    [Collection("Local endpoint")]
    public class StatsTests : IDisposable
    {
        private readonly UserInfo _user = new UserInfo { OSUser = "stats" + Guid.NewGuid().ToString("N"), Mail = "user@example.org", CodeClient = "CLIENT" };

        private static readonly System.Reflection.FieldInfo HostType =
            typeof(OfficeAppTypeFinder).GetField("_appType", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);

        // The test plays PowerPoint's part: the session takes its application from the Office host.
        public StatsTests() => HostType.SetValue(null, (OfficeAppType?)OfficeAppType.PowerPoint);

        public void Dispose() => HostType.SetValue(null, null);

        private string[] SessionFiles() => Directory.GetFiles(FileSystem.Stats, $"PowerPoint_{_user.OSUser}_*.json");

        [Fact]
        public void ASessionIsTrackedAndPersistedToItsFile()
        {
            var lastUsedUpdates = 0;
            StatsTracker.SignalSessionStart(() => _user, () => lastUsedUpdates++);

            StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertSection);
            StatsTracker.TrackRepeatedActions(LorviLinActions.LibSlidePublished, 3);
            StatsTracker.TrackTechnicalStat("technical");
            StatsTracker.TrackSingleAction(LorviLinActions.NoTrack);

            var file = SessionFiles().Single();
            var sessionStats = JsonConvert.DeserializeObject<SessionStats>(File.ReadAllText(file));
            File.Delete(file);
            Assert.Equal(_user.OSUser, sessionStats.Session.OSUser);
            Assert.Equal(new[] { nameof(LorviLinActions.PPTInsertSection), nameof(LorviLinActions.LibSlidePublished), nameof(LorviLinActions.TechnicalStatWithMetadata) },
                sessionStats.Stats.Select(s => s.Feature.ToString()));
            Assert.Equal(3, sessionStats.Stats[1].Count);
            Assert.Equal(new[] { "technical" }, sessionStats.Stats[2].Metadata);
            // Only the two active usages mark the add-in as used.
            Assert.Equal(2, lastUsedUpdates);
        }

        [Fact]
        public async Task StatsFilesAreSentByGroupsAndDeletedOnlyOnceTheServerConfirmsThem()
        {
            // Twelve day-old session files, the newest first: the first group of ten is accepted by
            // the server, the second group of two is refused.
            var files = Enumerable.Range(0, 12).Select(i =>
            {
                var session = new Session(_user, DateTime.Today, Guid.NewGuid());
                new SessionStatsPersister(session).Persist(new List<Statistic> { new Statistic(LorviLinActions.PPTOutline, i + 1, DateTimeOffset.Now) });
                var file = new FileInfo(SessionFiles().Single(f => f.Contains(session.SessionId.ToString())));
                file.LastWriteTimeUtc = DateTime.UtcNow.AddDays(-2).AddMinutes(-i);
                return file;
            }).ToList();

            List<List<string>> received;
            var environment = EndPoints.TargetEnvironment;
            EndPoints.TargetEnvironment = TargetEnvironment.Local;
            try
            {
                using (var server = new StatsServer(requestIndex => requestIndex == 0))
                {
                    await StatsProcessorFactory.Create(_user).ProcessAsync();
                    received = server.ReceivedFileNames;
                    Assert.Empty(server.Faults);
                }
            }
            finally
            {
                EndPoints.TargetEnvironment = environment;
            }

            var remaining = SessionFiles();
            Array.ForEach(remaining, File.Delete);
            Assert.Equal(new[] { 10, 2 }, received.Select(r => r.Count));
            Assert.Equal(files.Take(10).Select(f => f.Name), received[0]);
            Assert.Equal(files.Skip(10).Select(f => f.FullName).OrderBy(n => n), remaining.OrderBy(n => n));
        }

        private static string Decrypt(string data) => StringEncryption<AesManaged>.Decrypt(data);

        /// <summary>
        /// The statistics endpoint on this machine: it checks each upload and accepts the request
        /// when its rule says so, answering with the encrypted names it stored.
        /// </summary>
        private sealed class StatsServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Func<int, bool> _accepts;
            public readonly List<List<string>> ReceivedFileNames = new List<List<string>>();
            public readonly List<string> Faults = new List<string>();

            public StatsServer(Func<int, bool> accepts)
            {
                _accepts = accepts;
                _listener.Prefixes.Add(EndPoints.LocalAddress + "/");
                _listener.Start();
                Task.Run(ServeAsync);
            }

            private async Task ServeAsync()
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = await _listener.GetContextAsync(); }
                    catch (Exception) { return; }
                    string body;
                    using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                        body = reader.ReadToEnd();

                    var parts = Regex.Matches(body, "name=\"?(\\w+)\"?(?:; filename=\"?([^\";\\r\\n]+)\"?)?[^\\n]*\\n(?:[^\\r\\n]+\\r?\\n)*\\r?\\n([^\\r\\n]*)")
                        .Cast<Match>().Select(m => (name: m.Groups[1].Value, fileName: m.Groups[2].Value, value: m.Groups[3].Value)).ToList();
                    Check(parts.Single(p => p.name == "email").value, "user@example.org");
                    Check(parts.Single(p => p.name == "clientCode").value, "CLIENT");
                    Check(parts.Single(p => p.name == "trackingDeactivated").value, "False");
                    var files = parts.Where(p => p.name == "files").ToList();
                    foreach (var file in files)
                    {
                        var stats = JsonConvert.DeserializeObject<SessionStats>(Decrypt(file.value));
                        if (!Decrypt(file.fileName).Contains(stats.Session.SessionId.ToString())) Faults.Add("file name and content differ");
                    }
                    ReceivedFileNames.Add(files.Select(f => Decrypt(f.fileName)).ToList());

                    var accepted = _accepts(ReceivedFileNames.Count - 1);
                    context.Response.StatusCode = accepted ? 200 : 500;
                    var answer = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(new StatsCollectionApiResponse { ProcessedFiles = files.Select(f => f.fileName).ToList() }));
                    context.Response.OutputStream.Write(answer, 0, answer.Length);
                    context.Response.Close();
                }
            }

            private void Check(string encrypted, string expected)
            {
                if (Decrypt(encrypted) != expected) Faults.Add($"expected {expected}");
            }

            public void Dispose() => _listener.Close();
        }

        private class UserInfo : IUserInfoForStats
        {
            public string CodeClient { get; set; }
            public string CodeMachine { get; set; }
            public string Mail { get; set; }
            public bool UsageStatisticsDeactivated { get; set; }
            public string ComputerName { get; set; }
            public string OSDomain { get; set; }
            public string OSUser { get; set; }
            public string OSVersion { get; set; }
            public string OfficeVersion { get; set; }
            public string LorviLinVersion { get; set; }
            public string LorviLinSetupVersion { get; set; }
        }
    }
}
