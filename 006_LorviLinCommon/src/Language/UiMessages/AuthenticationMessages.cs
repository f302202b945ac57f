/*
 * Writes the authentication window title into the shared Messages.Authentication object for "en"
 * or "fr". Any other value, null included, leaves the title unchanged without error.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public class AuthenticationMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    Messages.Authentication.AuthenticationTitle = "Authentication";
                    break;

                case "fr":
                    Messages.Authentication.AuthenticationTitle = "Authentification";
                    break;
            }
        }
    }
}
