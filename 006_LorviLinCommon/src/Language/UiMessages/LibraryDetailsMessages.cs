/*
 * Holds the no-result text, chosen once by language code. "en" and "fr" return early, and any
 * other code or null throws ArgumentException.
 */
namespace LorviLin.Common.Language.UiMessages
{
	public class LibraryDetailsMessages
	{
		public readonly string NoResult;

		public LibraryDetailsMessages(string language)
		{
			switch (language)
			{
				case "en":
					NoResult = "No Results.";
					return;
				case "fr":
					NoResult = "Pas de résultat.";
					return;
			}
			throw new System.ArgumentException("Unknown value: " + (language ?? "null"), "language");
		}
	}
}
