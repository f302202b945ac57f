/*
 * Sets the text of the summary shown after a workbook clean: a title, a success line, file size
 * results, and counts of removed cells, styles and names. Several entries are composite format
 * strings whose numbers come from the caller. Singular and plural forms are separate entries, so
 * the caller chooses one by count.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanSuccessMessages
    {
        public static void SetTranslations(string language)
        {
            switch(language)
            {
                case "en":
                    Messages.CleanSuccessWindow.Title = "Workbook Clean";
                    Messages.CleanSuccessWindow.CleanSuccessfullyCompleted = "Clean successfully completed";
                    // {0:p0} multiplies a ratio by 100 and shows it as a percentage with no
                    // decimals. A reduction of 0.375 shows as 38 percent, with the percent sign
                    // placed according to the current culture.
                    Messages.CleanSuccessWindow.SizeReduction = "The size of your file has been reduced by {0:p0}.";
                    // Separate messages cover a size that could not be computed, a size that did
                    // not shrink, and a format where size is not meaningful. The percentage line
                    // is only one of several outcomes.
                    Messages.CleanSuccessWindow.SizeReductionNotComputable = "The file size could not be computed.";
                    Messages.CleanSuccessWindow.NoSizeReduction = "The size of your file has not been reduced.";
                    // {0:n0} and {1:n0} print the before and after sizes with group separators and
                    // no decimals. Under an English culture, 2048.4 and 1536 render as "From
                    // 2,048kb to 1,536kb.", and the French label uses ko.
                    Messages.CleanSuccessWindow.SizeReductionDetails = "From {0:n0}kb to {1:n0}kb.";
                    // Counts use the same n0 format, so 1500 cells gives "1,500 cells removed"
                    // under English formatting.
                    Messages.CleanSuccessWindow.CellsDeletedSingular = "{0:n0} cell removed";
                    Messages.CleanSuccessWindow.CellsDeletedPlural = "{0:n0} cells removed";
                    Messages.CleanSuccessWindow.StylesDeletedSingular = "{0:n0} style removed";
                    Messages.CleanSuccessWindow.StylesDeletedPlural = "{0:n0} styles removed";
                    Messages.CleanSuccessWindow.NameDeletedSingular = "{0:n0} name removed";
                    Messages.CleanSuccessWindow.NamesDeletedPlural = "{0:n0} names removed";
                    Messages.CleanSuccessWindow.FileSizeIsNotRelevantForThisFormat = "File size reduction is not relevant for the source format.";
                    break;

                case "fr":
                    Messages.CleanSuccessWindow.Title = "Nettoyage du classeur";
                    Messages.CleanSuccessWindow.CleanSuccessfullyCompleted = "Nettoyage effectué avec succès";
                    Messages.CleanSuccessWindow.SizeReduction = "La taille du fichier a été réduite de {0:p0}.";
                    Messages.CleanSuccessWindow.SizeReductionNotComputable = "La taille du fichier n'a pas pu être calculée.";
                    Messages.CleanSuccessWindow.NoSizeReduction = "La taille du fichier n'a pas été réduite.";
                    Messages.CleanSuccessWindow.SizeReductionDetails = "De {0:n0}ko à {1:n0}ko.";
                    Messages.CleanSuccessWindow.CellsDeletedSingular = "{0:n0} cellule supprimée";
                    Messages.CleanSuccessWindow.CellsDeletedPlural = "{0:n0} cellules supprimées";
                    Messages.CleanSuccessWindow.StylesDeletedSingular = "{0:n0} style supprimé";
                    Messages.CleanSuccessWindow.StylesDeletedPlural = "{0:n0} styles supprimés";
                    Messages.CleanSuccessWindow.NameDeletedSingular = "{0:n0} nom supprimé";
                    Messages.CleanSuccessWindow.NamesDeletedPlural = "{0:n0} noms supprimés";
                    Messages.CleanSuccessWindow.FileSizeIsNotRelevantForThisFormat = "La réduction de taille de fichier n'est pas significative pour ce format de source.";
                    break;
            }
        }
    }
}
