/*
 * Holds English or French texts for the sizing guide: save and close confirmations, a prompt to
 * select a PowerPoint object, and the guide's explanation. ExcelWdPptLinkMessages builds it from
 * its own language code, and any code other than "en" or "fr" throws ArgumentException.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// All six properties are get-only and set once by the constructor.
    /// </summary>
    public class SizingGuideMessages
    {
        public string ConfirmSaving { get; }
        public string ConfirmSavingMessage { get; }
        public string ConfirmClosing { get; }
        public string ConfirmClosingMessage { get; }
        public string SelectAnObjectInPowerPoint { get; }
        public string SizingGuideExplanation { get; }

        public SizingGuideMessages(string language)
        {
            switch (language)
            {
                case "en":
                    ConfirmSaving = "Confirm saving";
                    // The $ prefix has no placeholders here, so these strings are plain constants.
                    ConfirmSavingMessage = $"We could not remove the destination guide before saving this spreadsheet. Do you want to save anyway?";
                    ConfirmClosing = "Confirm closing";
                    ConfirmClosingMessage = $"We could not remove the destination guide, do you want to close anyway?";
                    SelectAnObjectInPowerPoint = "Please select a shape or a placeholder in PowerPoint.";
                    // Two literals joined with \r\n, so the explanation shows as two lines.
                    SizingGuideExplanation = "This guide is the size of the area you selected in PowerPoint." +
                                             "\r\nAdjust your Excel items to fit into the dimensions and then Export.";
                    break;
                case "fr":
                    ConfirmSaving = "Confirmer la sauvegarde";
                    ConfirmSavingMessage = $"Impossible de supprimer le guide d'export avant la sauvegarde. Voulez-vous sauvegarder malgré tout ?";
                    ConfirmClosing = "Confirmer la fermeture";
                    ConfirmClosingMessage = $"Impossible de supprimer le guide d'export, voulez-vous quitter malgré tout ?";
                    SelectAnObjectInPowerPoint = "Veuillez sélectionner une forme ou une zone de texte dans PowerPoint.";
                    SizingGuideExplanation = "Ce guide est à la taille de votre sélection dans Powerpoint.\r\nAjustez les éléments dans Excel pour qu'ils s'adaptent aux dimensions avant d'exporter.";
                    break;
                default:
                    // Built by interpolation instead of the null check used elsewhere, so a null
                    // code gives the message "Unknown value ''".
                    throw new ArgumentException($"Unknown value '{language}'", nameof(language));
            }
        }
    }
}
