/*
 * Records user actions for the current session and saves them to disk after each one. A
 * process-wide instance is reached through Instance. SignalSessionStart must be called first: it
 * stores the user-info and last-used-date callbacks that tracking relies on. Each accepted action
 * is appended in memory and the whole list is rewritten to the session file. When the local date
 * changes, Instance is replaced by a tracker for a new daily session with an empty list.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Config;
using LorviLin.Common.Logging;

namespace LorviLin.Stats.Tracking
{
    public class StatsTracker : IStatsTracker
    {
        /// <summary>
        /// Builds the first tracker on first access. Later day changes replace _instance, not this
        /// lazy value.
        /// </summary>
        private static readonly Lazy<StatsTracker> LazyInstance = new Lazy<StatsTracker>(() => new StatsTracker());

        private readonly IList<Statistic> _stats;
        private readonly ISessionStatsPersister _persister;
        private readonly Session _session;

        /// <summary>
        /// Both callbacks are null until SignalSessionStart runs. Invoking _updateLastUsedDate
        /// while it is null raises the NullReferenceException that TrackRepeatedActions catches.
        /// </summary>
        private static Action _updateLastUsedDate;
        private static Func<IUserInfoForStats> _userInfo;
        private static StatsTracker _instance;

        /// <summary>
        /// The day check runs only once user info is set. The new tracker keeps the SessionId but
        /// takes today's date, so its file name differs, and the previous day's file is left as it
        /// was.
        /// </summary>
        public static StatsTracker Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = LazyInstance.Value;
                }

                // Renew stats session if day has changed since last track
                if (_userInfo != null)
                {
                    var today = DateTimeOffset.Now.Date;
                    if (_instance._session.UsageDate.Date != today)
                    {
                        _instance = new StatsTracker(new Session(_userInfo(), today, _instance._session.SessionId));
                    }
                }

                return _instance;
            }
        }

        public StatsTracker() : this(CreateDefaultSession())
        {
        }

        public StatsTracker(Session session)
        {
            _session = session;
            _persister = new SessionStatsPersister(session);
            _stats = new List<Statistic>();
        }



        /// <summary>
        /// Without user info, the session falls back to the empty constructor, leaving its fields
        /// at their default values.
        /// </summary>
        private static Session CreateDefaultSession()
        {
            if (_userInfo != null)
            {
                return new Session(_userInfo(), DateTimeOffset.Now.Date, Guid.NewGuid());
            }
            return new Session();
        }


        /// <summary>
        /// Stores the callbacks first, because Instance and Track read them. It then writes the
        /// current list, which may be empty, so a session file exists from the start.
        /// </summary>
        public static void SignalSessionStart(Func<IUserInfoForStats> userInfo, Action updateLastUsedDate)
        {
            _userInfo = userInfo;
            _updateLastUsedDate = updateLastUsedDate;
            Instance.TryPersist();
        }


        public static void TrackTechnicalStat(string singleMetadata)
        {
            Instance.Track(LorviLinActions.TechnicalStatWithMetadata, 1, new SingleMetadata(singleMetadata));
        }

        /// <summary>
        /// A null or empty string is tracked with no metadata, giving an empty Metadata list rather
        /// than one blank entry.
        /// </summary>
        public static void TrackSingleAction(LorviLinActions trackRecord, string singleMetadata)
        {
            if(string.IsNullOrEmpty(singleMetadata))
            {
                TrackSingleAction(trackRecord);
            }
            else
            {
                TrackSingleAction(trackRecord, new SingleMetadata(singleMetadata));
            }
        }

        public static void TrackSingleAction(LorviLinActions trackRecord)
        {
            TrackRepeatedActions(trackRecord, 1);
        }

        public static void TrackSingleAction(LorviLinActions trackRecord, IMetadata metadata)
        {
            TrackRepeatedActions(trackRecord, 1, metadata);
        }

        /// <summary>
        /// Catches only NullReferenceException, the error raised when tracking runs before
        /// SignalSessionStart. Other exceptions propagate to the caller.
        /// </summary>
        public static void TrackRepeatedActions(LorviLinActions trackRecord, int count, IMetadata metadata = null)
        {
            try
            {
                Instance.Track(trackRecord, count, metadata);
            }
            catch (NullReferenceException ex)
            {
                Log.Error($"Stat {trackRecord} won't be tracked because it was called too early.", ex);
            }
        }

        /// <summary>
        /// Next(0, 100) returns 0 to 99, so only a draw of 0 continues, which is about one call in
        /// a hundred. Debug runs are never recorded.
        /// </summary>
        public static void TrackLoadTime(DateTime now, DateTime startTime, LorviLinActions action)
        {
            var rnd = new Random();

            // Sample 1% event logging to avoid flooding the stats.
            if (rnd.Next(0, 100) != 0)
            {
                return;
            }
            if (EnvironmentDetector.Debug)
            {
                return;
            }

            var timeElapsed = (now - startTime).TotalMilliseconds;
            // Convert.ToInt32 rounds rather than truncates: 1234.6 ms is stored as "1235".
            var elapsedTime = Convert.ToInt32(timeElapsed);

            TrackSingleAction(action, new SingleMetadata(elapsedTime.ToString()));
        }

        /// <summary>
        /// The last-used date is updated before the deactivation check, so it still changes when
        /// the user has turned statistics off.
        /// </summary>
        public void Track(LorviLinActions action, int count, IMetadata metadata)
        {
            if (EnvironmentDetector.IsRunningFromTests) return;

            // No need to call update when registering a technical stat
            if (action.IsActiveUsage() && count > 0)
            {
                _updateLastUsedDate();
            }

            // Not taken into account by Upsight
            if (ShouldNotWrite(action))
            {
                // Skipped actions are neither kept in memory nor written.
                return;
            }

            Log.Info("StatsTracker: Track " + action);
            var statistic = new Statistic(action, count, DateTimeOffset.Now, metadata?.Metadata);
            _stats.Add(statistic);
            // Persisting the full list after each action means a crash loses at most the action
            // whose write failed.
            TryPersist();
        }

        /// <summary>
        /// Invokes _userInfo, so it also depends on SignalSessionStart having run.
        /// </summary>
        private static bool ShouldNotWrite(LorviLinActions action)
        {
            return action == LorviLinActions.NoTrack
                || EnvironmentDetector.IsRunningFromTests
                || _userInfo().UsageStatisticsDeactivated;
        }

        /// <summary>
        /// A failed write is only logged. The stats stay in memory and are written with the next
        /// successful call.
        /// </summary>
        private void TryPersist()
        {
            try
            {
                _persister.Persist(_stats);
            }
            catch (Exception ex)
            {
                Log.Error("Failed to persist stats to file", ex);
            }
        }
    }
}
