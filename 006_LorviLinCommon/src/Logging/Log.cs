/*
 * Writes the add-in's log through log4net. The static constructor builds one pattern layout,
 * shares it between a date-rolling file appender and an in-memory appender, and registers both on
 * this assembly's repository; it then takes the "LorviLin" logger and prunes old log files. If any
 * of those steps throws, _myLog stays null, and Info, Debug, Warning, Error, Fatal, LorviLinStart
 * and LorviLinStop do nothing because they call it through the null-conditional operator. Each
 * level method first prefixes the message with the caller's file, member and line, which the
 * compiler fills in. GetDebugAppender swaps the logger once, so later calls write through the
 * "Root" logger.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
using System.Runtime.CompilerServices;
using log4net;
using log4net.Appender;
using log4net.Core;
using LorviLin.Common.Config;
using LorviLin.Common.Enums;

namespace LorviLin.Common.Logging
{
    /// <summary>
    /// This is an easy to use logging class
    /// </summary>
    public class Log
    {
        /// <summary>
        /// Null when setup failed, and the level methods check it with ?. before writing.
        /// GetDebugAppender replaces it once with the "Root" logger.
        /// </summary>
        private static ILog _myLog;
        /// <summary>
        /// Set on the first GetDebugAppender call so that the logger swap happens only once.
        /// </summary>
        private static bool _isDebugEnabled;
        /// <summary>
        /// Off until SetWithAdditionalInfo(true) is called; while it is off, AdditionalInfo returns
        /// before formatting anything.
        /// </summary>
        private static bool _withAdditionalInfo;
        /// <summary>
        /// Static field initializers run before the static constructor body, so this value is ready
        /// when pruning starts. It strips the log extension from the full LogFile path, which
        /// leaves a path prefix shared by the active file and the date-rolled copies named after
        /// it. The file search compares full paths against this prefix, so the prefix includes the
        /// folder.
        /// </summary>
        private static readonly string LogFilenameWithoutExtension = ApplicationConfig.LogFile.Replace(DataFilesExtensions.GetExtension(Constants.ExtensionWithoutDot.Log), string.Empty);

        /// <summary>
        /// Puts the level left-aligned in 7 columns, then the ISO 8601 timestamp, then the thread
        /// name right-aligned in 11 columns, then the message and a line break.
        /// </summary>
        public const string Pattern = "%-7level %date{ISO8601} %11thread   %message%newline";

        /// <summary>
        /// This class has only static members
        /// It can't be instantiated
        /// </summary>
        private Log()
        {
        }

        /// <summary>
        /// Logging starts at the first use: a daily rolling file at ApplicationConfig.LogFile, and the
        /// in-memory appender the debug pane reads. Old files are pruned then. If the log folder cannot be
        /// used, nothing is logged.
        /// </summary>
        static Log()
        {
            try
            {
                var layout = new log4net.Layout.PatternLayout(Pattern);
                // log4net applies the properties of a layout or appender only when ActivateOptions
                // is called after they are set, so each of the three objects gets this call before
                // it is used.
                layout.ActivateOptions();
                // AppendToFile keeps earlier entries instead of truncating the file. The Date
                // rolling mode moves the content to a file named after LogFile plus a date suffix
                // when the date changes.
                var fileAppender = new RollingFileAppender
                {
                    File = ApplicationConfig.LogFile,
                    AppendToFile = true,
                    RollingStyle = RollingFileAppender.RollingMode.Date,
                    Layout = layout
                };
                fileAppender.ActivateOptions();
                // GetDebugAppender searches for the name "MemoryAppender", so the two strings must
                // stay equal. This appender keeps the formatted events in memory for the debug
                // pane to read.
                var memoryAppender = new MemoryAppender { Name = "MemoryAppender", Layout = layout };
                memoryAppender.ActivateOptions();
                // Attaches both appenders to this assembly's repository, which is also the
                // repository the logger on the next line comes from.
                log4net.Config.BasicConfigurator.Configure(LogManager.GetRepository(typeof(Log).Assembly), fileAppender, memoryAppender);
                _myLog = LogManager.GetLogger(typeof(Log).Assembly, "LorviLin");
                // Runs only after configuration succeeded, and it catches its own errors, so a
                // pruning failure never disables logging.
                TryToDeleteOldLogFiles();
            }
            catch (Exception)
            {
                // A static constructor runs only once per process, so after a failure here logging
                // stays off for the process's lifetime.
                _myLog = null;
            }
        }

        /// <summary>
        /// This method attempts to delete all log files except the six most recent ones.
        /// </summary>
        private static void TryToDeleteOldLogFiles()
        {
            // The outer try covers failures of the listing itself, such as a missing log folder.
            try
            {
                // The files come newest first, so Skip(6) yields only the older ones, and ToList
                // finishes listing them before any file is deleted. For example, with seven
                // matching files only the oldest is removed.
                foreach (var file in GetCurrentApplicationLogFilesOrderedByAge().Skip(6).ToList())
                {
                    // A delete that fails is skipped, so the remaining older files are still
                    // tried.
                    try
                    {
                        // delete file without control => errors are caught
                        file.Delete();
                    }
                    catch { }
                }
            }
            catch { }
        }

        /// <summary>
        /// The folder is read when this method is called. The prefix filter, the FileInfo creation
        /// and the newest-first sort run only when the result is enumerated.
        /// </summary>
        private static IEnumerable<FileInfo> GetCurrentApplicationLogFilesOrderedByAge()
        {
            return Directory.GetFiles(FileSystem.Log)
                .Where(f => f.StartsWith(LogFilenameWithoutExtension))
                .Select(f => new FileInfo(f))
                .OrderByDescending(f => f.LastWriteTime);

        }

        private static string FormatMessage(string message, string memberName, string sourceFilePath, int sourceLineNumber)
        {
            try
            {
                var filename = Path.GetFileNameWithoutExtension(sourceFilePath)?.Replace(" ", "") ?? "";
                return $"{filename}.{memberName}:{sourceLineNumber}".PadRight(60, ' ') + " " + message;
            }
            catch { }

            return message;
        }

        /// <summary>
        /// The parameterless GetRepository resolves the calling assembly's repository, which is
        /// this assembly's, so this is the repository the static constructor configured. First
        /// throws if that repository holds no rolling file appender.
        /// </summary>
        private static RollingFileAppender GetRollingFileAppender()
        {
            return log4net.LogManager.GetRepository().GetAppenders().OfType<RollingFileAppender>().First();
        }

        /// <summary>
        /// Looks in the current logger's repository and returns null if no memory appender there
        /// carries the name given in the static constructor.
        /// </summary>
        public static MemoryAppender GetDebugAppender()
        {
            if (_myLog is null)
                return null;

            // Activate level DEBUG if needed (at the first call to this method)
            if (!_isDebugEnabled)
            {
                // GetLogger called with a name alone uses the calling assembly's repository, which
                // is this one, so the swap keeps the same appenders. From then on every level
                // method logs under the name "Root" instead of "LorviLin".
                _myLog = LogManager.GetLogger("Root");
                _isDebugEnabled = true;
            }

            return _myLog.Logger.Repository.GetAppenders().OfType<MemoryAppender>()
                .FirstOrDefault(app => app.Name == "MemoryAppender");
        }

        /// <summary>
        /// Should be called when the add-in is activated
        /// </summary>
        public static void LorviLinStart()
        {
            // The variable is null when absent, and the empty fallback makes both prefix checks
            // below fail without throwing.
            var sessionName = System.Environment.GetEnvironmentVariable("SessionName") ?? "";

            _myLog?.Info("");
            _myLog?.Info("####################################################################################################");
            _myLog?.Info("####################################    LorviLin Start    ###########################################");
            // Only a session name that starts with ICA or RDP, in any letter case, adds a line;
            // any other name adds nothing between the banner lines.
            if (sessionName.StartsWith("ICA", StringComparison.OrdinalIgnoreCase))
                _myLog?.Info("##############################    Application is running on Citrix    ##############################");
            if (sessionName.StartsWith("RDP", StringComparison.OrdinalIgnoreCase))
                _myLog?.Info("################################    Application is running on RDP    ###############################");
            _myLog?.Info("####################################################################################################");
        }

        /// <summary>
        /// Should be called when the add-in is deactivated
        /// </summary>
        public static void LorviLinStop()
        {
            _myLog?.Info("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%");
            _myLog?.Info("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%    LorviLin Stop    %%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%");
            _myLog?.Info("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%");
            _myLog?.Info("");
        }

        /// <summary>
        /// Log additional info to file
        /// </summary>
        public static void AdditionalInfo(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            if (!_withAdditionalInfo)
                return;

            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            // Passing typeof(Log) tells log4net where the wrapper ends, so location data points at
            // the caller. Verbose ranks below Debug in log4net, so a LogLevel of Debug or higher
            // drops these entries even while the flag is on.
            _myLog.Logger.Log(typeof(Log), Level.Verbose, message, ex);             
        }

        /// <summary>
        /// Log info to file
        /// </summary>
        public static void Info(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            // The message is formatted even when _myLog is null; in that case the write below is
            // skipped.
            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            _myLog?.Info(message, ex);                      
        }

        /// <summary>
        /// Log debug info to file
        /// </summary>
        public static void Debug(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            // Debug entries are discarded whenever LogLevel is set above Debug.
            _myLog?.Debug(message, ex);
        }

        /// <summary>
        /// Log warning message to file
        /// </summary>
        public static void Warning(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            _myLog?.Warn(message, ex);
        }

        /// <summary>
        /// Log error message to file
        /// </summary>
        public static void Error(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            _myLog?.Error(message, ex);
        }

        /// <summary>
        /// Log fatal message to file
        /// </summary>
        public static void Fatal(string message,
            Exception ex = null,
            [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            message = FormatMessage(message, memberName, sourceFilePath, sourceLineNumber);

            _myLog?.Fatal(message, ex);
        }

        /// <summary>
        /// Reads and sets the threshold of the whole repository, so one value filters both
        /// appenders: events below it never reach the file or the memory appender.
        /// </summary>
        public static Level LogLevel
        {
            get => _myLog.Logger.Repository.Threshold;
            set => _myLog.Logger.Repository.Threshold = value;
        }

        public static void SetWithAdditionalInfo(bool withAdditionalInfo)
        {
            // Takes effect at the next AdditionalInfo call; entries already skipped are not
            // recovered.
            _withAdditionalInfo = withAdditionalInfo;
        }

        public static string GetMostRecentLogFileName()
        {
            // Returns the matching file with the latest write time. First throws
            // InvalidOperationException when the log folder holds no matching file.
            return GetCurrentApplicationLogFilesOrderedByAge().First().FullName;
        }
    }
}
