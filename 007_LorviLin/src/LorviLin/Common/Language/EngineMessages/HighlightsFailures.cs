/*
 * Sets the English or French wording for two confirmation prompts used when highlights could not
 * be removed, one before saving and one before closing. Each prompt is a title plus a question,
 * held as separate Messages.HighlightsFailure members.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class HighlightsFailures
    {
        public static void SetTranslations(string language)
        {
            // Only the exact codes "en" and "fr" assign text. Any other value leaves all four
            // members as they were.
            switch(language)
            {
                case "en":
                    Messages.HighlightsFailure.ConfirmSaving = "Confirm saving";
                    Messages.HighlightsFailure.ConfirmSavingMessage = "We could not remove the highlights before saving this spreadsheet. Do you want to save anyway?";
                    Messages.HighlightsFailure.ConfirmClosing = "Confirm closing";
                    Messages.HighlightsFailure.ConfirmClosingMessage = "We could not hide the highlights, do you want to close anyway?";
                    break;
                case "fr":
                    Messages.HighlightsFailure.ConfirmSaving = "Confirmer la sauvegarde";
                    Messages.HighlightsFailure.ConfirmSavingMessage = "Impossible de supprimer les indicateurs d'export avant la sauvegarde. Voulez-vous sauvegarder malgré tout ?";
                    Messages.HighlightsFailure.ConfirmClosing = "Confirmer la fermeture";
                    Messages.HighlightsFailure.ConfirmClosingMessage = "Impossible de supprimer les indicateurs d'export, voulez-vous quitter malgré tout ?";
                    break;
            }
        }
    }
}
