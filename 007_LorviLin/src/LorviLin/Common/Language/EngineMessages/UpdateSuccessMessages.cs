/*
 * Sets the confirmation text shown after an Excel link update and the label for its
 * do-not-display-again check box, in English or French. An unrecognised code leaves both members
 * unchanged.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class UpdateSuccessMessages
    {
        public static void SetTranslations(string language)
        {
            switch(language)
            {
                case "en":
                    Messages.UpdateSuccessWindow.UpdateSuccessBodyText = "Excel link updated";
                    Messages.UpdateSuccessWindow.DoNotDisplayCheckBox = "Do not display again";
                    break;

                case "fr":
                    Messages.UpdateSuccessWindow.UpdateSuccessBodyText = "Lien Excel mis à jour";
                    Messages.UpdateSuccessWindow.DoNotDisplayCheckBox = "Ne plus afficher";
                    break;
            }
        }
    }
}
