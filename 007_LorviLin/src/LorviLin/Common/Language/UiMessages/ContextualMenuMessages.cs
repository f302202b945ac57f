/*
 * Holds the two English or French error texts shown when creating an Excel link fails, one for a
 * closed source workbook and one for changed clipboard content, chosen once by the language code
 * passed to the constructor.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class ContextualMenuMessages
    {
        public readonly string ErrorSelectionSource;
        public readonly string ErrorClipboardChanged;

        public ContextualMenuMessages(string language)
        {
            switch (language)
            {
                case "en":
                    // The \n separates the shared first sentence, that the link could not be
                    // created, from the specific cause shown on the next line.
                    ErrorSelectionSource = "Could not create an Excel Link.\nWhen creating an Excel link, make sure the source workbook remains open.";
                    ErrorClipboardChanged = "Could not create an Excel Link.\nClipboard content has changed.";
                    break;
                case "fr":
                    ErrorSelectionSource = "Impossible de créer un lien Excel.\nLors de la création d'un lien Excel, assurez-vous que le classeur source reste ouvert.";
                    ErrorClipboardChanged = "Impossible de créer un lien Excel.\nLe contenu du presse papier a changé.";
                    break;
                default:
                    // Any code other than an exact "en" or "fr", including null, throws here.
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }
    }
}
