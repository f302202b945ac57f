/*
 * Sets the single waiting message shown while a workbook is being cleaned, in English or French.
 * Other language codes leave Messages.CleanWaitWindow unchanged.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanWaitMessages
    {
        public static void SetTranslations(string language)
        {
            switch(language)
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
