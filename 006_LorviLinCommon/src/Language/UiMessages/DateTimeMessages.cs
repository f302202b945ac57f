/*
 * Holds unit words and day-count formats for "en" or "fr", set once in the constructor, plus
 * static date and time patterns read from the current culture on every access. ToNumberOfDays
 * combines the two day formats with Messages.Pluralize.
 */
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
					return;
				case "fr":
					Second = "seconde";
					Minute = "minute";
					Hour = "heure";
					XxDay = "{0} jour";
					XxDays = "{0} jours";
					Week = "semaine";
					Month = "mois";
					// French uses "mois" for both, so Month and Months are equal in that case.
					Months = "mois";
					Year = "an";
					return;
			}
			throw new System.ArgumentException("Unknown value: " + (language ?? "null"), "language");
		}

		public static string DayFormat
		{
			get { return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern; }
		}
		public static string TimeFormat
		{
			get { return CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern; }
		}
		public static string DateTimeFormat
		{
			// Joined with a space; under en-US this gives "M/d/yyyy h:mm tt".
			get { return DayFormat + " " + TimeFormat; }
		}
		public static string DottedDateTimeFormat
		{
			get { return DayFormat + " • " + TimeFormat; }
		}
		
		/// <summary>
		/// Passes number twice to Pluralize, alongside the two day texts that each hold a {0} slot.
		/// </summary>
		public string ToNumberOfDays(int number)
		{
			return Messages.Pluralize(number, XxDay, XxDays, number);
		}
	}
}
