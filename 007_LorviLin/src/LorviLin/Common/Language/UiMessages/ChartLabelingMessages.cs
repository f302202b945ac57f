/*
 * Supplies the English or French texts used when attaching data labels to a chart. These are error
 * messages about the chosen range, workbook or chart, plus display names for label positions from
 * Above to Best Fit. The constructor picks the language once and fills readonly fields, and any
 * code other than an exact "en" or "fr" throws ArgumentException.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class ChartLabelingMessages
    {
        public readonly string SeriesCanNotBeLabeled;
        public readonly string WrongAddress;
        public readonly string WrongRangeSize;
        public readonly string SelectSingleCell;
        public readonly string WrongWb;
        public readonly string ChartDeleted;
        public readonly string Above;
        public readonly string Below;
        public readonly string Left;
        public readonly string Right;
        public readonly string Center;
        public readonly string InsideBase;
        public readonly string InsideEnd;
        public readonly string OutsideEnd;
        public readonly string BestFit;

        /// <summary>
        /// The readonly fields can be assigned only here, so the language chosen at construction
        /// fixes every text for the object's lifetime.
        /// </summary>
        public ChartLabelingMessages(string language)
        {
            switch (language)
            {
                case "en":
                    SeriesCanNotBeLabeled = "Data labels cannot be attached to the data of the selected chart.";
                    WrongAddress = "Wrong address.";
                    // The English text says the range size does not match the series, while the
                    // French one asks for a range of the same size as the selected series; both
                    // address the same condition.
                    WrongRangeSize = "The size of the selected range does not match the size of the data series.";
                    SelectSingleCell = "Please select a single cell.";
                    // According to its text, this is the refusal for a range that would link
                    // labels into another workbook; the field name is kept as it stands.
                    WrongWb = "Data labels cannot contain links to other workbooks. Please select a different range.";
                    ChartDeleted = "The chart you are trying to modify has been deleted.";
                    // The position names are display wording, not literal translations. English
                    // Above and Below become French Haut and Bas, Center reads "Centered", and
                    // BestFit reads "Ajuster" in French.
                    Above = "Above";
                    Below = "Below";
                    Left = "Left";
                    Right = "Right";
                    Center = "Centered";
                    InsideBase = "Inside Base";
                    InsideEnd = "Inside End";
                    OutsideEnd = "Outside End";
                    BestFit = "Best Fit";
                    break;
                case "fr":
                    SeriesCanNotBeLabeled = "Impossible d'affecter des étiquettes aux données du graphique sélectionné.";
                    WrongAddress = "Impossible de sélectionner une plage de données à l'aide de l'adresse renseignée.";
                    WrongRangeSize = "Veuillez sélectionner une plage de données de même taille que la série sélectionnée.";
                    SelectSingleCell = "Veuillez sélectionner une cellule.";
                    WrongWb = "Les étiquettes de données ne peuvent pas contenir de liens vers un autre classeur. Veuillez sélectionner une autre plage de données.";
                    ChartDeleted = "Le graphique que vous tentez de modifier n'existe plus.";
                    Above = "Haut";
                    Below = "Bas";
                    Left = "Gauche";
                    Right = "Droite";
                    Center = "Centré";
                    InsideBase = "Intérieur base";
                    InsideEnd = "Bord intérieur";
                    OutsideEnd = "Bord extérieur";
                    BestFit = "Ajuster";
                    break;
                default:
                    // The message includes the rejected value, or the word null, and names the
                    // parameter so the caller can see which argument failed.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
