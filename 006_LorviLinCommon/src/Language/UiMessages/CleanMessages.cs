/*
 * Fills the shared Messages.CleanWindow object with the labels for the workbook clean window. The
 * strings fall into three groups, Names, Styles and View, followed by the label of the button that
 * runs the clean. Each option has a label, and most also have a tooltip or warning that describes
 * what the option removes. Because the target is shared state, each call overwrites the labels set
 * by the previous call. A code other than "en" or "fr", null included, matches no case and leaves
 * the labels unchanged without throwing.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    // This is the window title; the next line is the header of the Names group.
                    Messages.CleanWindow.CleanTitle = "Clean Operations";
                    Messages.CleanWindow.NamesOperations = "Names ";
                    Messages.CleanWindow.RemoveFullyCorruptedNames = "Remove fully corrupted names";
                    // Fully corrupted means the name contains nothing but '#REF!'. The next option
                    // is broader and takes any name with at least one '#REF!'.
                    Messages.CleanWindow.RemoveFullyCorruptedNamesTooltip = "Remove names containing '#REF!' only.";
                    Messages.CleanWindow.RemoveNamesWithError = "Remove names containing an error";
                    Messages.CleanWindow.RemoveNamesWithErrorTooltip = "Remove names containing at least one '#REF!'.";
                    // This warning goes with the broader option: a name that mixes '#REF!' with
                    // valid references would still be removed.
                    Messages.CleanWindow.RemoveValidReferencesWarning = "You may lose names containing valid references.";
                    Messages.CleanWindow.RemoveUnavailableNames = "Remove unavailable names";
                    // Targets '#N/A' values, as opposed to the '#REF!' errors handled by the two
                    // options above.
                    Messages.CleanWindow.RemoveUnavailableNamesTooltip = "Remove names containing at least one '#N/A'.";
                    Messages.CleanWindow.RemoveNamesWithThirdPartyNames = "Remove names with Factset and Capital IQ names";

                    Messages.CleanWindow.StylesOperations = "Styles";
                    Messages.CleanWindow.RemoveUnusedStyles = "Remove unused styles";
                    // The tooltip says which styles are kept: the built-in ones and those actually
                    // in use.
                    Messages.CleanWindow.RemoveUnusedStylesTooltip =
                        "Keep the built-in styles and the ones you actually use.";

                    Messages.CleanWindow.ViewOperations = "View";
                    Messages.CleanWindow.Crop = "Crop worksheets to their actual range";
                    // The \n splits the tooltip into a description of the crop and a note that
                    // cells outside the range holding only formatting are deleted.
                    Messages.CleanWindow.CropTooltip = "Scope the visible range to cells with content.\nCells outside this range containing only formatting information will be deleted.";
                    // Warns that the crop can be slow.
                    Messages.CleanWindow.CropWarning = "This operation may take some time.";

                    Messages.CleanWindow.CleanButton = "Clean";

                    break;
                case "fr":
                    Messages.CleanWindow.CleanTitle = "Opérations de nettoyage";
                    Messages.CleanWindow.NamesOperations = "Noms";
                    Messages.CleanWindow.RemoveFullyCorruptedNames = "Supprimer les noms totalement corrompus";
                    // The French tooltips use « » quotation marks around the error values, where
                    // the English ones use single quotes.
                    Messages.CleanWindow.RemoveFullyCorruptedNamesTooltip =
                        "Supprime les noms comportant uniquement « #REF! ».";
                    Messages.CleanWindow.RemoveNamesWithError = "Supprimer les noms comportant une erreur";
                    Messages.CleanWindow.RemoveNamesWithErrorTooltip =
                        "Supprime les noms comportant au moins un « #REF! ».";
                    Messages.CleanWindow.RemoveValidReferencesWarning =
                        "Vous pourriez perdre des noms comportant des références valables.";
                    Messages.CleanWindow.RemoveUnavailableNames = "Supprimer les noms non disponibles";
                    Messages.CleanWindow.RemoveUnavailableNamesTooltip =
                        "Supprime les noms comportant au moins un « #N/A ».";
                    Messages.CleanWindow.RemoveNamesWithThirdPartyNames =
                        "Supprimer les noms comportant des noms Factset et Capital IQ";

                    Messages.CleanWindow.StylesOperations = "Styles";
                    Messages.CleanWindow.RemoveUnusedStyles = "Supprimer les styles non utilisés";
                    Messages.CleanWindow.RemoveUnusedStylesTooltip =
                        "Conserve les styles par défaut et ceux que vous utilisez réellement.";
                    
                    // The French View group header is plural ("Vues").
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
