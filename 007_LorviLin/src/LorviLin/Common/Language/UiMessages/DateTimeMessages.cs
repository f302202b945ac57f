/*
 * Holds English or French words for time units and day counts, plus static date and time patterns.
 * The patterns come from the current culture rather than from the language chosen in the
 * constructor, so the two can differ. Instances are built per language like the other message
 * classes, while the static format properties need no instance.
 */
using System;
using System.Globalization;

namespace LorviLin.Common.Language.UiMessages
{
    public class DateTimeMessages
    {
        public readonly string Second;
        public readonly string Minute;
        public readonly string Hour;
        public readonly string XxDay;
        public readonly string XxDays;
        public readonly string Week;
        public readonly string Month;
        public readonly string Months;
        public readonly string Year;

        public static string DayFormat
        {
            // Read on each access from CultureInfo.CurrentCulture, so it follows the thread's
            // culture at call time. Under en-US it is "M/d/yyyy".
            get { return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern; }
        }

        public static string TimeFormat
        {
            get { return CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern; }
        }

        public DateTimeMessages(string language)
        {
            switch (language)
            {
                case "en":
                    Second = "second";
                    Minute = "minute";
                    Hour = "hour";
                    XxDay = "{0} day";
                    XxDays = "{0} days";
                    Week = "week";
                    Month = "month";
                    Months = "months";
                    Year = "year";
                    break;
                case "fr":
                    Second = "seconde";
                    Minute = "minute";
                    Hour = "heure";
                    XxDay = "{0} jour";
                    XxDays = "{0} jours";
                    Week = "semaine";
                    // French uses "mois" for both singular and plural, so Month and Months hold
                    // the same text in that branch.
                    Month = "mois";
                    Months = "mois";
                    Year = "an";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }

        public static string DateTimeFormat
        {
            // Joins the two culture patterns with a space. Under en-US this gives "M/d/yyyy h:mm
            // tt", and the dotted variant below puts " • " between them instead.
            get { return DayFormat + " " + TimeFormat; }
        }

        public static string DottedDateTimeFormat
        {
            get { return DayFormat + " • " + TimeFormat; }
        }

        public string ToNumberOfDays(int number)
        {
            // Passes number both first and last to Messages.Pluralize, with the singular and
            // plural formats between. Both formats hold a {0} slot for the count.
            return Messages.Pluralize(number, XxDay, XxDays, number);
        }
    }
}
