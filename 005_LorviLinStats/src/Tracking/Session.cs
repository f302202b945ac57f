/*
 * Header for one day's stats: identity, date, application and environment details. It is
 * serialized together with the statistics into each session file.
 */
using System;
using LorviLin.Common;
using LorviLin.Common.Attributes;

namespace LorviLin.Stats.Tracking
{
    [Serializable]
    [SerializedIn("Exchanges with LorviLin endpoints", Method.JSON, "")]
    public class Session
    {
        public Guid SessionId;
        public DateTime UsageDate;
        public string Application;
        public string OSDomain;
        public string OSUser;
        public string OSVersion;
        public string OfficeVersion;
        public string LorviLinVersion;
        public string MachineCode;
        public string ComputerName;

        /// <summary>
        /// Generate new stats session
        /// </summary>
        /// <remarks>This is empty ctor to please xml serializer. Do not use.</remarks>
        public Session() { }

        /// <summary>
        /// The values copied here stay fixed for the life of the session, even if the source user
        /// info changes later.
        /// </summary>
        public Session(IUserInfoForStats userInfo, DateTime sessionDate, Guid sessionId)
        {
            SessionId = sessionId;
            // StatsTracker passes only a date here, and with SessionId it makes up the file name,
            // so a new date means a new file.
            UsageDate = sessionDate;
            // The same application name is used by StatsFilesFinder to choose which files to
            // upload.
            Application = OfficeAppTypeFinder.GetApplicationName;
            OSDomain = userInfo.OSDomain;
            OSUser = userInfo.OSUser;
            OSVersion = userInfo.OSVersion;
            OfficeVersion = userInfo.OfficeVersion;
            LorviLinVersion = userInfo.LorviLinVersion;
            MachineCode = userInfo.CodeMachine;
            ComputerName = userInfo.ComputerName;
        }
    }
}
