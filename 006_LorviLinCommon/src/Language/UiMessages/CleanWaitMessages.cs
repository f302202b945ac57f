/*
 * Sets the single progress message shown while a file is being cleaned, in the shared
 * Messages.CleanWaitWindow object. A code other than "en" or "fr" leaves it unchanged without
 * throwing.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanWaitMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    Messages.CleanWaitWindow.LorviLinIsCleaningYourFile = "LorviLin is cleaning your file";
                    break;
                case "fr":
                    Messages.CleanWaitWindow.LorviLinIsCleaningYourFile = "LorviLin nettoie votre fichier";
                    break;
            }
        }
    }
}
