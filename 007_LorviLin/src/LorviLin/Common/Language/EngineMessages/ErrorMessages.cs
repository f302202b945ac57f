/*
 * Sets the unmanaged-error window's title, introduction, details header and send-button text, and
 * the plain error window's title, to English or French. Both cases assign the same five members,
 * and an unknown or null code assigns none and keeps the previous text.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class ErrorMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    {
                        // UnmanagedErrorWindow and ErrorWindow are separate groups, so each needs
                        // its own assignment in every language case.
                        Messages.UnmanagedErrorWindow.ErrorTitle = "An error occurred";
                        Messages.UnmanagedErrorWindow.Introduction = "LorviLin failed unexpectedly.";
                        Messages.UnmanagedErrorWindow.HeaderErrorDetails = "Click here for error details";
                        Messages.UnmanagedErrorWindow.SendButton = "Contact support";
                        Messages.ErrorWindow.Title = "Error";
                    }

                    break;
                case "fr":
                    {
                        Messages.UnmanagedErrorWindow.ErrorTitle = "Une erreur s'est produite";
                        Messages.UnmanagedErrorWindow.Introduction = "LorviLin a échoué inopinément";
                        Messages.UnmanagedErrorWindow.HeaderErrorDetails = "Voir les détails de l'erreur";
                        Messages.UnmanagedErrorWindow.SendButton = "Contacter le support";
                        Messages.ErrorWindow.Title = "Erreur";
                    }

                    break;
            }
        }
    }
}
