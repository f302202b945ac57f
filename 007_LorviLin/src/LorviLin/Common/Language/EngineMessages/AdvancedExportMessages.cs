/*
 * Fills the advanced export window's labels, tooltips and choices into the shared Messages store,
 * in English or French. SetTranslations takes a language code and overwrites fourteen
 * AdvancedExportWindow members with that language's text. Messages keeps the values after the
 * call, so any later read of these members sees the language set most recently.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class AdvancedExportMessages
    {
        public static void SetTranslations(string language)
        {
            // The match is an exact, case-sensitive string comparison with no default branch. Only
            // "en" and "fr" assign anything. Any other code, such as "EN", "de" or null, changes
            // nothing, and each entry keeps the value it already held.
            switch (language)
            {
                // Both cases set the same fourteen members. A new key added to only one branch
                // stays stale or unset whenever the other language is chosen.
                case "en":
                    Messages.AdvancedExportWindow.AdvancedExportWindowTitle = "Advanced Export";
                    Messages.AdvancedExportWindow.AdvancedExportExportTo = "Export to:";
                    // Powerpoint and Word are product names, so the French branch repeats them
                    // unchanged.
                    Messages.AdvancedExportWindow.AdvancedExportPowerpoint = "Powerpoint";
                    Messages.AdvancedExportWindow.AdvancedExportWord = "Word";
                    Messages.AdvancedExportWindow.AdvancedExportResizeTitle = "Resize to fit the selection in Powerpoint/Word";
                    Messages.AdvancedExportWindow.AdvancedExportResizeTitleTooltip = "Resize selection in Excel to match the selection in PowerPoint/Word";
                    // No and Yes are separate entries that answer the resize question in the title
                    // just above them.
                    Messages.AdvancedExportWindow.AdvancedExportResizeNo = "No";
                    Messages.AdvancedExportWindow.AdvancedExportResizeYes = "Yes";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveTitle = "When updating:";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveVisibility = "Preserve cells' current visibility";
                    // The two preserve options each pair a short label with a longer tooltip
                    // explaining how an update treats hidden cells or image width.
                    Messages.AdvancedExportWindow.AdvancedExportPreserveVisibilityTooltip = "If cells visibility has changed when the exported image is updated (i.e. by hiding or grouping cells), LorviLin will restore it to its current state.";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveWidth = "Preserve image width in PowerPoint/Word";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveWidthTooltip = "If cells/chart width changes in Excel, width in PowerPoint will not be impacted by an update.";
                    Messages.AdvancedExportWindow.AdvancedExportCancelButton = "Cancel";
                    break;

                // The French block mirrors the English one member for member. Only the wording
                // differs.
                case "fr":
                    Messages.AdvancedExportWindow.AdvancedExportWindowTitle = "Export Avancé";
                    Messages.AdvancedExportWindow.AdvancedExportExportTo = "Exporter vers:";
                    Messages.AdvancedExportWindow.AdvancedExportPowerpoint = "Powerpoint";
                    Messages.AdvancedExportWindow.AdvancedExportWord = "Word";
                    Messages.AdvancedExportWindow.AdvancedExportResizeTitle = "Redimensionner à la largeur de la sélection dans PowerPoint/Word:";
                    Messages.AdvancedExportWindow.AdvancedExportResizeTitleTooltip = "Adapter la largeur de l'image d'export à l'objet sélectionné dans PowerPoint/Word";
                    Messages.AdvancedExportWindow.AdvancedExportResizeNo = "Non";
                    Messages.AdvancedExportWindow.AdvancedExportResizeYes = "Oui";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveTitle = "Lors des mises à jour:";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveVisibility = "Conserver la visibilité actuelle des cellules";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveVisibilityTooltip = "La visibilité actuelle des cellules sera conservée dans l'image d'export lors des mises à jour même si celle-ci change dans le fichier source après";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveWidth = "Conserver la largeur de l'image dans PowerPoint/Word";
                    Messages.AdvancedExportWindow.AdvancedExportPreserveWidthTooltip = "La largeur de l'image d'export sera conservée lors des mises à jour même si celle-ci change dans le fichier source après";
                    Messages.AdvancedExportWindow.AdvancedExportCancelButton = "Annuler";
                    break;
            }
        }
    }
}
