using System;
using System.Globalization;
using LorviLin.Common.Language;

namespace LorviLin.Common.Extensions
{
    public static class DateTimeExtensions
    {
        private static CultureInfo Culture => LangManager.LorviLinUICulture;

        /// <summary>
        /// The date and time in the user's time zone, short form of the add-in's language.
        /// </summary>
        public static string ToLocalDisplayableTime(this DateTime dateTime)
        {
            return dateTime.ToLocalTime().ToString("g", Culture);
        }

        public static string ToShortTime(this DateTime dateTime)
        {
            return dateTime.ToString("t", Culture);
        }

        /// <summary>
        /// How long before now the date is, in the largest whole unit: "3 days", "1 hour", "2 minutes".
        /// </summary>
        public static string ReadableDateAgoFrom(this DateTime dateTime, DateTime now)
        {
            var elapsed = now - dateTime;
            var french = LangManager.IsInFrench;
            if (elapsed.TotalDays >= 1)
            {
                return Count((int)elapsed.TotalDays, french ? "jour" : "day");
            }
            if (elapsed.TotalHours >= 1)
            {
                return Count((int)elapsed.TotalHours, french ? "heure" : "hour");
            }
            return Count(Math.Max(0, (int)elapsed.TotalMinutes), "minute");
        }

        private static string Count(int number, string unit)
        {
            return $"{number} {unit}{(number > 1 ? "s" : string.Empty)}";
        }
    }
}
