/*
 * Supplies English or French text for the window that shows where an Excel link's data came from
 * and lists candidate source workbooks among those open. SetTranslations writes twenty-two members
 * of Messages.SourceFinderWindow in one pass. They cover last-update details, the potential-source
 * list, update options and the buttons for displaying, using or permanently assigning a source.
 * Formatting placeholders appear only in OpenTooltip.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class SourceFinderMessages
    {
        public static void SetTranslations(string language)
        {
            // The switch compares the code exactly. A value such as "fr-FR" or null matches
            // neither case and leaves every member unchanged.
            switch(language)
            {
                case "en":
                    Messages.SourceFinderWindow.WindowTitle = "Excel Link Information";
                    Messages.SourceFinderWindow.UpdateOptions = "Options";
                    // UpdateOptions and ExportOptions are separate headings. The English
                    // UpdateOptions reads just "Options", and the French gives both headings their
                    // own wording.
                    Messages.SourceFinderWindow.ExportOptions = "Export Options";
                    Messages.SourceFinderWindow.LastUpdate = "Last update";
                    Messages.SourceFinderWindow.PotentialSources = "Potential sources among open workbooks";
                    Messages.SourceFinderWindow.RefreshButton = "Refresh";
                    Messages.SourceFinderWindow.PreserveInitialVisibility = "Restore source cells visibility before update";
                    Messages.SourceFinderWindow.PreserveWidth = "Preserve width";
                    Messages.SourceFinderWindow.DisplaySourceButton = "Display";
                    Messages.SourceFinderWindow.UseForUpdateButton = "Use for update";
                    Messages.SourceFinderWindow.AssignSourceButton = "Use for update and permanently assign source";
                    // The \r\n\r\n sequence leaves a blank line between the action's description
                    // and the warning that it cannot be undone. Where line breaks are rendered,
                    // the two appear as separate paragraphs.
                    Messages.SourceFinderWindow.AssignSourceTooltip = "Update with this source and make sure that, in the future, this will be the only one available.\r\n\r\nWarning! This action cannot be undone!";
                    Messages.SourceFinderWindow.WarningTitle = "Warning";
                    // SourceOutdated is worded as a short headline, and SourceOutdatedExplanation
                    // gives the reason behind it. WarningTitle is the caption text for the same
                    // warning.
                    Messages.SourceFinderWindow.SourceOutdated = "This source might be outdated.";
                    Messages.SourceFinderWindow.SourceOutdatedExplanation = "Last update was made from a more recent version of the workbook.";
                    // {0} receives the source file's name or path. For example, formatting with
                    // "Q3.xlsx" yields "Open the source file Q3.xlsx".
                    Messages.SourceFinderWindow.OpenTooltip = "Open the source file {0}";
                    Messages.SourceFinderWindow.CopySourcePath = "Copy link";
                    Messages.SourceFinderWindow.CopySourcePathTooltip = "Copy the link to the clipboard";
                    // The three last-update tooltips each describe one recorded fact: when the
                    // update happened, on which sheet, and by which user.
                    Messages.SourceFinderWindow.LastUpdateDateTooltip = "Date and time of the last update.";
                    Messages.SourceFinderWindow.LastUpdateWorksheetToolTip = "Sheet used for last update.";
                    Messages.SourceFinderWindow.LastUpdateUserTooltip = "Name of the user who made the last update.";
                    // NoPotentialSources is the text for an empty candidate list.
                    Messages.SourceFinderWindow.NoPotentialSources = "No sources available";
                    break;

                case "fr":
                    Messages.SourceFinderWindow.WindowTitle = "Informations lien Excel";
                    Messages.SourceFinderWindow.UpdateOptions = "Options";
                    Messages.SourceFinderWindow.ExportOptions = "Options d'export";
                    Messages.SourceFinderWindow.LastUpdate = "Dernière mise à jour";
                    Messages.SourceFinderWindow.PotentialSources = "Sources potentielles parmi les classeurs ouverts";
                    Messages.SourceFinderWindow.RefreshButton = "Rafraîchir";
                    Messages.SourceFinderWindow.PreserveInitialVisibility = "Rétablir la visibilité des cellules avant la mise à jour";
                    Messages.SourceFinderWindow.PreserveWidth = "Conserver la largeur de l'image";
                    Messages.SourceFinderWindow.DisplaySourceButton = "Afficher";
                    Messages.SourceFinderWindow.UseForUpdateButton = "Utiliser pour la mise à jour";
                    Messages.SourceFinderWindow.AssignSourceButton = "Utiliser pour la mise à jour et affecter définitivement";
                    // The French tooltip keeps the same \r\n\r\n split, so both languages lay out
                    // the warning as its own paragraph.
                    Messages.SourceFinderWindow.AssignSourceTooltip = "Mettre à jour avec cette source et faire qu'à l'avenir uniquement celle-ci soit proposée.\r\n\r\nAttention ! Cette opération est irréversible.";
                    Messages.SourceFinderWindow.WarningTitle = "Attention";
                    Messages.SourceFinderWindow.SourceOutdated = "Cette source peut contenir des données périmées.";
                    Messages.SourceFinderWindow.SourceOutdatedExplanation = "La dernière mise à jour a été faite depuis une version plus récente du classeur.";
                    Messages.SourceFinderWindow.OpenTooltip = "Ouvre le fichier d'origine {0}";
                    Messages.SourceFinderWindow.CopySourcePath = "Copier le lien";
                    Messages.SourceFinderWindow.CopySourcePathTooltip = "Copie le lien dans le presse papier";
                    Messages.SourceFinderWindow.LastUpdateDateTooltip = "Date et heure de la dernière mise à jour.";
                    Messages.SourceFinderWindow.LastUpdateWorksheetToolTip = "Feuille utilisée pour la dernière mise à jour.";
                    Messages.SourceFinderWindow.LastUpdateUserTooltip = "Utilisateur Windows lors de la dernière mise à jour.";
                    Messages.SourceFinderWindow.NoPotentialSources = "Aucune source disponible";
                    break;
            }
        }
    }
}
