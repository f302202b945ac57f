/*
 * Writes a session's statistics as indented JSON to a file in the stats folder, named after the
 * session.
 */
using System.IO;
using Newtonsoft.Json;
using LorviLin.Common.FileIO;
using System.Collections.Generic;
using LorviLin.Common.Config;

namespace LorviLin.Stats.Tracking
{
    public class SessionStatsPersister : ISessionStatsPersister
    {
        private readonly Session _session;

        public SessionStatsPersister(Session session)
        {
            _session = session;
        }

        /// <summary>
        /// The whole list is serialized each time, and the write below opens the file with
        /// FileMode.Create, which overwrites it, so the file always holds every stat tracked so far
        /// in the session.
        /// </summary>
        public void Persist(IList<Statistic> stats)
        {
            var json = JsonConvert.SerializeObject(new SessionStats(_session, stats), new JsonSerializerSettings { Formatting = Formatting.Indented });
            WriteJsonToSessionStatsFile(GetFilepath(_session), json);
        }

        private static string GetFilepath(Session session)
        {
            return Path.Combine(FileSystem.Stats, GetFilename(session));
        }

        private static string GetFilename(Session session)
        {
            // Gives "{Application}_{OSUser}_{yyyy-MM-dd}_{SessionId}.json". The leading
            // application name and the .json extension are what StatsFilesFinder filters on.
            return $"{session.Application}_{session.OSUser}_{session.UsageDate.ToString("yyyy-MM-dd")}_{session.SessionId}.json";
        }

        private static void WriteJsonToSessionStatsFile(string filepath, string json)
        {
            using (var fs = SafeFileStream.GetSafeFileStream(filepath, mode: FileMode.Create, access: FileAccess.Write))
            using (var writer = new StreamWriter(fs))
            {
                writer.Write(json);
            }
        }
    }
}
