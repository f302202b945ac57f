/*
 * Sets the shared authentication title for "fr" or "en". Any other code leaves the existing title
 * in place, since no default case runs.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public class AuthenticationMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "fr":
                    Messages.Authentication.AuthenticationTitle = "Authentification";
                    break;
                case "en":
                    Messages.Authentication.AuthenticationTitle = "Authentication";
                    break;
            }
        }
    }
}
