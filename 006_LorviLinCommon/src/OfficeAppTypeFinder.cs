using System;
using System.Diagnostics;
using LorviLin.Common.Config;
using LorviLin.Common.Enums;
using LorviLin.Common.Logging;

namespace LorviLin.Common
{
    /// <summary>
    /// This class helps to determine with which Office application the add-in is used
    /// </summary>
    public static class OfficeAppTypeFinder
    {
        /// <summary>
        /// Caches only a recognised host; an unrecognised process is looked up again, and logged
        /// again, on every read.
        /// </summary>
        private static OfficeAppType? _appType;

        public static OfficeAppType? CurrentAppType
        {
            get
            {
                if (_appType != null)
                    return _appType;

                var processName = Process.GetCurrentProcess().ProcessName;

                // Process names compare case-insensitively, so "EXCEL" and "excel" both map to
                // Excel.
                if (string.Equals(processName, "Excel", StringComparison.OrdinalIgnoreCase))
                    _appType = OfficeAppType.Excel;

                else if (string.Equals(processName, "Powerpnt", StringComparison.OrdinalIgnoreCase))
                    _appType = OfficeAppType.PowerPoint;

                else if (string.Equals(processName, "Winword", StringComparison.OrdinalIgnoreCase))
                    _appType = OfficeAppType.Word;

                else
                {
                    Log.Error($"Couldn't identify in which application the user is. Process name is '{Process.GetCurrentProcess().ProcessName}'");
                    return null;
                }

                return _appType;
            }
        }

        public static string CurrentAppName => GetAppName(CurrentAppType);

        /// <summary>
        /// Returns an empty string for null and for any value other than the three host types,
        /// including Application.
        /// </summary>
        public static string GetAppName(OfficeAppType? officeAppType)
        {
            if (officeAppType != null)
            {
                switch (officeAppType)
                {
                    case OfficeAppType.PowerPoint:
                        return nameof(OfficeAppType.PowerPoint);
                    case OfficeAppType.Excel:
                        return nameof(OfficeAppType.Excel);
                    case OfficeAppType.Word:
                        return nameof(OfficeAppType.Word);
                }
            }


            return string.Empty;
        }


        /// <summary>
        /// Unlike CurrentAppName, outside tests this throws for an unknown host instead of
        /// returning an empty string.
        /// </summary>
        public static string GetApplicationName
        {
            get
            {
                // Read before the test check, so an unrecognised host is still logged as an error
                // during tests.
                var appType = CurrentAppType;
                // If we're running from tests, returning null for the target framework breaks the tests as
                // the Dispatcher used as base by most SmartDialogs realize checks that we are on a thread
                // of the right type. Returning 'application" avoids that.

                if (EnvironmentDetector.IsRunningFromTests)
                    return "Application";
                else
                    if (appType == null)
                    throw new NotSupportedException("Unidentified application");
                else
                    return appType.ToString();
            }
        }
    }
}
