/*
 * Provides the wording for the workbook clean window, whose options fall under Names, Styles and
 * View headings. Options carry tooltips, and those that can lose data or take long get a separate
 * warning line. SetTranslations assigns eighteen Messages.CleanWindow members for "en" or "fr" in
 * a single pass.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanMessages
    {
        public static void SetTranslations(string language)
        {
            // Exact matching on "en" or "fr" only. Any other code, including null, leaves the
            // members holding their previous text.
            switch(language)
            {
                case "en":
                    Messages.CleanWindow.CleanTitle = "Clean Operations";
                    Messages.CleanWindow.NamesOperations = "Names ";
                    Messages.CleanWindow.RemoveFullyCorruptedNames = "Remove fully corrupted names";
                    // The two #REF! tooltips differ in scope. A fully corrupted name contains only
                    // #REF!, while a name with an error contains at least one. Every name matched
                    // by the first option therefore also matches the second.
                    Messages.CleanWindow.RemoveFullyCorruptedNamesTooltip = "Remove names containing '#REF!' only.";
                    Messages.CleanWindow.RemoveNamesWithError = "Remove names containing an error";
                    Messages.CleanWindow.RemoveNamesWithErrorTooltip = "Remove names containing at least one '#REF!'.";
                    // This warning follows the at-least-one-#REF! option because a name mixing a
                    // #REF! with valid references also matches that rule.
                    Messages.CleanWindow.RemoveValidReferencesWarning = "You may lose names containing valid references.";
                    Messages.CleanWindow.RemoveUnavailableNames = "Remove unavailable names";
                    // #N/A is Excel's not-available error value. This option uses the same
                    // at-least-one rule as the #REF! option above.
                    Messages.CleanWindow.RemoveUnavailableNamesTooltip = "Remove names containing at least one '#N/A'.";
                    Messages.CleanWindow.RemoveNamesWithThirdPartyNames = "Remove names with Factset and Capital IQ names";
                    Messages.CleanWindow.StylesOperations = "Styles";
                    Messages.CleanWindow.RemoveUnusedStyles = "Remove unused styles";
                    Messages.CleanWindow.RemoveUnusedStylesTooltip = "Keep the built-in styles and the ones you actually use.";
                    Messages.CleanWindow.ViewOperations = "View";
                    Messages.CleanWindow.Crop = "Crop worksheets to their actual range";
                    // The tooltip uses a bare \n to put the sentence about deleted formatting-only
                    // cells on its own line.
                    Messages.CleanWindow.CropTooltip = "Scope the visible range to cells with content.\nCells outside this range containing only formatting information will be deleted.";
                    Messages.CleanWindow.CropWarning = "This operation may take some time.";
                    Messages.CleanWindow.CleanButton = "Clean";
                    break;

                case "fr":
                    Messages.CleanWindow.CleanTitle = "Opérations de nettoyage";
                    Messages.CleanWindow.NamesOperations = "Noms";
                    Messages.CleanWindow.RemoveFullyCorruptedNames = "Supprimer les noms totalement corrompus";
                    // The French tooltips quote the error codes inside guillemets with spaces, «
                    // #REF! », following French typography.
                    Messages.CleanWindow.RemoveFullyCorruptedNamesTooltip = "Supprime les noms comportant uniquement « #REF! ».";
                    Messages.CleanWindow.RemoveNamesWithError = "Supprimer les noms comportant une erreur";
                    Messages.CleanWindow.RemoveNamesWithErrorTooltip = "Supprime les noms comportant au moins un « #REF! ».";
                    Messages.CleanWindow.RemoveValidReferencesWarning = "Vous pourriez perdre des noms comportant des références valables.";
                    Messages.CleanWindow.RemoveUnavailableNames = "Supprimer les noms non disponibles";
                    Messages.CleanWindow.RemoveUnavailableNamesTooltip = "Supprime les noms comportant au moins un « #N/A ».";
                    Messages.CleanWindow.RemoveNamesWithThirdPartyNames = "Supprimer les noms comportant des noms Factset et Capital IQ";
                    Messages.CleanWindow.StylesOperations = "Styles";
                    Messages.CleanWindow.RemoveUnusedStyles = "Supprimer les styles non utilisés";
                    Messages.CleanWindow.RemoveUnusedStylesTooltip = "Conserve les styles par défaut et ceux que vous utilisez réellement.";
                    Messages.CleanWindow.ViewOperations = "Vues";
                    Messages.CleanWindow.Crop = "Redimensionner les feuilles selon leur zone utilisée";
                    Messages.CleanWindow.CropTooltip = "Réduit la zone visible aux cellules avec du contenu.\nLes cellules en dehors de cette zone ne comportant qu'une mise en forme seront supprimées.";
                    Messages.CleanWindow.CropWarning = "Cette opération peut prendre un certain temps.";
                    Messages.CleanWindow.CleanButton = "Nettoyer";
                    break;
            }
        }
    }
}
