/*
 * Fills the shared Messages.Common2 strings for common buttons and labels with French or English
 * text. The language is chosen by a two-letter code such as the one ToLanguageString returns. Any
 * other code matches no case, so every string keeps whatever value it held before the call.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class CommonMessages
    {
        public static void SetTranslations(string language)
        {
            // The match is exact and case-sensitive, so "FR" or "fr-FR" sets nothing.
            switch (language)
            {
                // Both cases assign the same set of properties, so calling again with another
                // language replaces every string. A property set in only one case would keep the
                // previous language's text after a switch.
                case "fr":
                    Messages.Common2.NoResults = "Aucun résultat";
                    Messages.Common2.Ok = "OK";
                    Messages.Common2.Yes = "Oui";
                    Messages.Common2.Cancel = "Ignorer";
                    Messages.Common2.Loading = "Chargement...";
                    Messages.Common2.Apply = "Appliquer";
                    Messages.Common2.Create = "Créer";
                    Messages.Common2.Rename = "Renommer";
                    // The leading space lets the suffix go straight after another word, e.g.
                    // "Créer" becomes "Créer (avant-première)".
                    Messages.Common2.PreviewSuffix = " (avant-première)";
                    Messages.Common2.Help = "Aide";
                    Messages.Common2.Next = "Suivant";
                    Messages.Common2.Close = "Fermer";
                    Messages.Common2.Retry = "Réessayer";
                    Messages.Common2.Error = "Erreur";
                    Messages.Common2.AuthenticationError = "Accès non autorisé";
                    Messages.Common2.Stop = "Stop";
                    Messages.Common2.SelectAll = "Tout sélectionner";
                    Messages.Common2.Confirm = "Confirmer";
                    Messages.Common2.Insert = "Insérer";
                    Messages.Common2.Submit = "Envoyer";
                    break;
                case "en":

                    Messages.Common2.NoResults = "No results";
                    Messages.Common2.Ok = "OK";
                    Messages.Common2.Yes = "Yes";
                    Messages.Common2.Cancel = "Ignore";
                    Messages.Common2.Loading = "Loading...";
                    Messages.Common2.Apply = "Apply";
                    Messages.Common2.Create = "Create";
                    Messages.Common2.Rename = "Rename";
                    // For example, "Create" followed by this suffix gives "Create (preview)".
                    Messages.Common2.PreviewSuffix = " (preview)";
                    Messages.Common2.Help = "Help";
                    Messages.Common2.Next = "Next";
                    Messages.Common2.Close = "Close";
                    Messages.Common2.Retry = "Retry";
                    Messages.Common2.Error = "Error";
                    Messages.Common2.AuthenticationError = "Authentication error";
                    Messages.Common2.Stop = "Stop";
                    Messages.Common2.SelectAll = "Select All";
                    Messages.Common2.Confirm = "Confirm";
                    Messages.Common2.Insert = "Insert";
                    Messages.Common2.Submit = "Submit";
                    break;
            }
        }
    }
}
