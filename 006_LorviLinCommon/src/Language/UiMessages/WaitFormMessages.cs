/*
 * Picks three wait texts for "en" or "fr" in the constructor and keeps them in readonly fields. An
 * unknown or null language code throws ArgumentException naming the language parameter.
 */
namespace LorviLin.Common.Language.UiMessages
{
	public class WaitFormMessages
	{
		public readonly string CheckPrintVersion;
		public readonly string CreatePrintVersion;
		public readonly string GifInserter;

		public WaitFormMessages(string language)
		{
			switch (language)
			{
				// Each case returns, so the throw runs only when no case matched.
				case "en":
					CheckPrintVersion = "Checking the presentation, please wait.";
					CreatePrintVersion = "Creating the print version, please wait.";
					GifInserter = "Scanning your brain. Please do not move.";
					return;
				case "fr":
					CheckPrintVersion = "Vérification de la présentation, veuillez patienter.";
					CreatePrintVersion = "Création de la version d'impression, veuillez patienter.";
					GifInserter = "Analyse de votre cerveau en cours. Veuillez rester immobile.";
					return;
			}
			throw new System.ArgumentException("Unknown value: " + (language ?? "null"), "language");
		}
	}
}
