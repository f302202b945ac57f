/*
 * Holds the two error messages shown when creating an Excel link from the contextual menu fails.
 * One covers a source workbook that is no longer open, the other a clipboard whose content
 * changed. The fields are read-only and are set only by the constructor, so an instance keeps the
 * language it was built with. A code other than "en" or "fr", null included, throws
 * ArgumentException.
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
                    // Each message has a \n between the general failure line and its specific
                    // cause.
                    this.ErrorSelectionSource = "Could not create an Excel Link.\nWhen creating an Excel link, make sure the source workbook remains open.";
                    this.ErrorClipboardChanged = "Could not create an Excel Link.\nClipboard content has changed.";
                    break;
                case "fr":
                    this.ErrorSelectionSource = "Impossible de créer un lien Excel.\nLors de la création d'un lien Excel, assurez-vous que le classeur source reste ouvert.";
                    this.ErrorClipboardChanged = "Impossible de créer un lien Excel.\nLe contenu du presse papier a changé.";
                    break;
                default:
                    // For a null language the message reads "Unknown value null".
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }
    }
}
