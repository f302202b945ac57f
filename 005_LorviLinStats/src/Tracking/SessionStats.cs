/*
 * Shape of a session file: a session header and its statistics. SessionStatsPersister serializes
 * it, and StatsSender deserializes it to check a file before upload.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common;
using LorviLin.Common.Attributes;

namespace LorviLin.Stats.Tracking
{
    [Serializable]
    [SerializedIn("Exchanges with LorviLin endpoints", Method.JSON, "")]
    public class SessionStats
    {
        /// <summary>
        /// Readonly fields, so Json.NET fills them through the constructor, whose parameter names
        /// match the fields.
        /// </summary>
        public readonly Session Session;

        public readonly IList<Statistic> Stats;

        public SessionStats(Session session, IList<Statistic> stats)
        {
            Session = session;
            Stats = stats;
        }
    }
}
