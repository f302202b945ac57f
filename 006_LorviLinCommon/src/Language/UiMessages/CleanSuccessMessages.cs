/*
 * Fills the shared Messages.CleanSuccessWindow object with the text shown after a clean has
 * finished. Several entries are composite format strings, so the caller must supply the matching
 * arguments to string.Format. There are separate singular and plural forms for the counts of
 * deleted cells, styles and names. A code other than "en" or "fr" leaves the earlier values
 * untouched without throwing.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class CleanSuccessMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    Messages.CleanSuccessWindow.Title = "Workbook Clean";
                    Messages.CleanSuccessWindow.CleanSuccessfullyCompleted = "Clean successfully completed";
                    // {0:p0} expects a fraction and shows it as a percentage with no decimals. For
                    // example, 0.25 gives 25%, or "25 %" under a French culture; the exact form
                    // depends on the culture used for formatting.
                    Messages.CleanSuccessWindow.SizeReduction = "The size of your file has been reduced by {0:p0}.";
                    // These three messages cover the outcomes where no percentage is shown: a size
                    // that could not be computed, or one that did not shrink.
                    Messages.CleanSuccessWindow.SizeReductionNotComputable = "The file size could not be computed.";
                    Messages.CleanSuccessWindow.NoSizeReduction = "The size of your file has not been reduced.";
                    // Takes two arguments, the size before and after in kilobytes. {0:n0} rounds
                    // and adds group separators, so 1234.6 shows as 1,235 under an English
                    // culture.
                    Messages.CleanSuccessWindow.SizeReductionDetails = "From {0:n0}kb to {1:n0}kb.";
                    // Each count has a singular and a plural form, so the caller can choose one by
                    // the count. Each takes a single number in {0:n0} format.
                    Messages.CleanSuccessWindow.CellsDeletedSingular = "{0:n0} cell removed";
                    Messages.CleanSuccessWindow.CellsDeletedPlural = "{0:n0} cells removed";
                    Messages.CleanSuccessWindow.StylesDeletedSingular = "{0:n0} style removed";
                    Messages.CleanSuccessWindow.StylesDeletedPlural = "{0:n0} styles removed";
                    Messages.CleanSuccessWindow.NameDeletedSingular = "{0:n0} name removed";
                    Messages.CleanSuccessWindow.NamesDeletedPlural = "{0:n0} names removed";
                    // This message replaces the size figures when the source format gives no
                    // meaningful size reduction.
                    Messages.CleanSuccessWindow.FileSizeIsNotRelevantForThisFormat = "File size reduction is not relevant for the source format.";
                    break;
                case "fr":
                    Messages.CleanSuccessWindow.Title = "Nettoyage du classeur";
                    Messages.CleanSuccessWindow.CleanSuccessfullyCompleted = "Nettoyage effectué avec succès";
                    Messages.CleanSuccessWindow.SizeReduction = "La taille du fichier a été réduite de {0:p0}.";
                    Messages.CleanSuccessWindow.SizeReductionNotComputable = "La taille du fichier n'a pas pu être calculée.";
                    Messages.CleanSuccessWindow.NoSizeReduction = "La taille du fichier n'a pas été réduite.";
                    // The French details use "ko" as the unit where the English text uses "kb".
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
