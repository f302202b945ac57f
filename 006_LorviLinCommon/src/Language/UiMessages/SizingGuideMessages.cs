/*
 * Holds the text for the sizing guide: confirmation dialogs for saving or closing when the guide
 * could not be removed, a prompt to select an object in PowerPoint, and a two-line explanation of
 * the guide. The constructor accepts only "en" or "fr" and throws ArgumentException for any other
 * value. All properties are get-only.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class SizingGuideMessages
    {
        public SizingGuideMessages(string language)
        {
            switch (language)
            {
                case "en":
                    // The save and close dialogs each have a title and a message that asks whether
                    // to go ahead even though the guide is still there.
                    ConfirmSaving = "Confirm saving";
                    ConfirmSavingMessage =
                        "We could not remove the destination guide before saving this spreadsheet. Do you want to save anyway?";
                    ConfirmClosing = "Confirm closing";
                    ConfirmClosingMessage = "We could not remove the destination guide, do you want to close anyway?";
                    // This prompt is shown when nothing suitable is selected in PowerPoint to size
                    // the guide from.
                    SelectAnObjectInPowerPoint = "Please select a shape or a placeholder in PowerPoint.";
                    // The \r\n splits the explanation into what the guide represents and what the
                    // user should do before exporting.
                    SizingGuideExplanation =
                        "This guide is the size of the area you selected in PowerPoint.\r\nAdjust your Excel items to fit into the dimensions and then Export.";
                    break;
                case "fr":
                    ConfirmSaving = "Confirmer la sauvegarde";
                    ConfirmSavingMessage =
                        "Impossible de supprimer le guide d'export avant la sauvegarde. Voulez-vous sauvegarder malgré tout ?";
                    ConfirmClosing = "Confirmer la fermeture";
                    ConfirmClosingMessage =
                        "Impossible de supprimer le guide d'export, voulez-vous quitter malgré tout ?";
                    SelectAnObjectInPowerPoint = "Veuillez sélectionner une forme ou une zone de texte dans PowerPoint.";
                    SizingGuideExplanation =
                        "Ce guide est à la taille de votre sélection dans Powerpoint.\r\nAjustez les éléments dans Excel pour qu'ils s'adaptent aux dimensions avant d'exporter.";
                    break;
                default:
                    // Unlike the other message classes, a null language gives an empty pair of
                    // quotes in the message, "Unknown value ''", because interpolating null
                    // produces an empty string.
                    throw new ArgumentException($"Unknown value '{language}'", nameof(language));
            }
        }

        public string ConfirmSaving { get; }

        public string ConfirmSavingMessage { get; }

        public string ConfirmClosing { get; }

        public string ConfirmClosingMessage { get; }

        public string SelectAnObjectInPowerPoint { get; }

        public string SizingGuideExplanation { get; }
    }
}
