/*
 * Supplies the English or French texts for the custom chart features. These cover selection errors
 * for Waterfall, Stacked Waterfall and Marimekko creation, warnings about ambiguous Waterfall
 * data, results of updating charts and CAGRs, and refusals for total labels and CAGR placement.
 * The constructor chooses the language once and assigns the readonly fields in the matching switch
 * branch; other codes throw ArgumentException. Long texts are joined from string literals with +,
 * which yields one constant string, so the split only serves layout. The French texts call a
 * Waterfall a Bridge.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class CustomChartsMessages
    {
        /// <summary>
        /// The Small, InsufficientCells, Large, Range, Numeric, Merged, TooMuchData and
        /// MultiSelection texts each state one reason a selection is refused. Range and Numeric say
        /// "a chart" rather than "a Waterfall" in their wording.
        /// </summary>
        public readonly string WrongWaterfallSelectionSmall;
        public readonly string WrongWaterfallSelectionInsufficientCells;
        public readonly string WrongWaterfallSelectionLarge;
        public readonly string WrongWaterfallSelectionRange;
        public readonly string WrongWaterfallSelectionNumeric;
        public readonly string WrongWaterfallSelectionMerged;
        public readonly string WrongWaterfallSelectionTooMuchData;
        public readonly string WrongWaterfallMultiSelection;
        public readonly string WaterfallInconsistencyWarning;
        public readonly string WaterfallSeveralPossibilities;
        public readonly string WrongMarimekkoSelection;
        public readonly string WrongMarimekkoMultiSelection;
        public readonly string WrongStackedWaterfallSelectionTooMuchData;
        public readonly string WrongStackedWaterfall3Rows3Columns;
        public readonly string WrongStackedWaterfallSignMismatched;
        public readonly string WrongStackedWaterfallMultiSelection;
        public readonly string NoSmartFormatOnSpecialChart;
        public readonly string WrongUpdateSelectionNotAWaterfallOrCAGR;
        public readonly string WaterfallsAndCAGRWereUpdated;
        public readonly string NoChartSuccessfullyUpdated;
        public readonly string NoChartOrCAGRToUpdate;
        public readonly string WrongAddTotalDataLabelsToStackedChart;
        public readonly string WrongTopSeriesRepresentsTotal;
        public readonly string WrongCAGRChartType;
        public readonly string ChartIsNotAWaterfall;

        /// <summary>
        /// The language match is exact, and each field is set inside a branch because readonly
        /// fields accept assignment only in a constructor.
        /// </summary>
        public CustomChartsMessages(string language)
        {
            switch (language)
            {
                case "en":
                    // Each first fragment ends with a space. Without it, the two sentences would
                    // be joined with no gap after the period.
                    WrongWaterfallSelectionSmall = "A Waterfall cannot be created from the current selection. " +
                                                "One of the range dimensions must be larger than 2.";
                    WrongWaterfallSelectionInsufficientCells = "A Waterfall cannot be created from the current selection. " +
                                                            "Please select at least three cells.";
                    // Read together with WrongWaterfallSelectionSmall, the wording asks for one
                    // side larger than 2 and one side at most 2. A 2×5 range fits both texts, a
                    // 2×2 range matches the Small refusal, and a 3×4 range matches this one.
                    WrongWaterfallSelectionLarge = "A Waterfall cannot be created from the current selection. " +
                                                "One of the range dimensions must be lower or equal to 2.";
                    WrongWaterfallSelectionRange = "A chart cannot be created from the current selection. " +
                                                "Please select a range of cells.";
                    WrongWaterfallSelectionNumeric = "A chart cannot be created from the current selection. " +
                                                    "Please select numerical data.";
                    WrongWaterfallSelectionMerged = "LorviLin cannot generate a chart when the selection contains merged cells.";
                    // The limit of 100 values exists here only as literal text, repeated in the
                    // French branch. Any change to the limit means editing both strings by hand.
                    WrongWaterfallSelectionTooMuchData = "To ensure a readable display, a Waterfall cannot display " +
                                                        "more than 100 values.";
                    WrongWaterfallMultiSelection = "A Waterfall cannot be created from the current selection. " +
                                                    "Please select only a continuous range of cells.";
                    // Worded as a warning, not a refusal: it flags that the last value does not
                    // match the values before it.
                    WaterfallInconsistencyWarning = "Data used to create a Waterfall might be inconsistent! " +
                                                    "The last value does not match the others.";
                    // Tells the user to make intermediary results and the first and last column
                    // bold, so the data points to one of several possible representations.
                    WaterfallSeveralPossibilities = "Several representations are consistent with the data. " +
                                                    "If the result does not match what you expect, please apply a bold font to intermediary results, as well as the first and last column.";
                    // Per its text, a Marimekko needs at least two categories, a data series and a
                    // total series.
                    WrongMarimekkoSelection = "A Marimekko cannot be generated from the current selection. " +
                                                "Please insert at least two categories, a data series and a total series.";
                    WrongMarimekkoMultiSelection = "A Marimekko cannot be created from the current selection. " +
                                                    "Please select only a continuous range of cells.";
                    // The limit of 10 series is literal text in both branches, as with the
                    // Waterfall limit of 100.
                    WrongStackedWaterfallSelectionTooMuchData = "To ensure a readable display, a Stacked Waterfall cannot contain more than 10 series.";
                    WrongStackedWaterfall3Rows3Columns = "A three-row waterfall should contain no more than two columns.";
                    // Per its text, each line of data must hold values of a single sign; mixed
                    // positive and negative effects are refused.
                    WrongStackedWaterfallSignMismatched = "LorviLin cannot display effects composed of positive and negative data. " +
                                                            "Please reorganize your data so that each line contains only data of the same sign.";
                    WrongStackedWaterfallMultiSelection = "A Stacked Waterfall cannot be created from the current selection. " +
                                                            "Please select only a continuous range of cells.";
                    NoSmartFormatOnSpecialChart = "Smart Format does not apply to special charts.";
                    // Takes five arguments, and they are used out of order. {2} is the chart count
                    // and {3} a suffix after "chart", while {0} comes before "Y-axis scale", {4}
                    // is that word's suffix and {1} follows "and". For example, ("2", "1 CAGR",
                    // "3", "s", "s") gives "3 charts updated.\r\n(2 Y-axis scales and 1 CAGR)."
                    WaterfallsAndCAGRWereUpdated = "{2} chart{3} updated.\r\n({0} Y-axis scale{4} and {1}).";
                    // Per its text, chart update applies only to Waterfalls built from an open
                    // workbook or to charts containing a CAGR.
                    WrongUpdateSelectionNotAWaterfallOrCAGR = "Update Charts only applies to Waterfalls built using an open workbook or charts containing a CAGR." +
                                                               " Please select a suitable chart.";
                    // Differs from NoChartOrCAGRToUpdate: this one says updates were attempted and
                    // none succeeded, while that one says the workbook holds nothing to update.
                    NoChartSuccessfullyUpdated = "No charts or CAGR could be updated.";
                    NoChartOrCAGRToUpdate = "There is no Waterfall and no CAGR to update in this workbook.";
                    // This text and WrongTopSeriesRepresentsTotal state the two conditions for
                    // adding total labels: a vertical stacked bar chart, and a top series equal to
                    // the total of the others.
                    WrongAddTotalDataLabelsToStackedChart = "This operation can only be performed on vertical stacked bar charts.";
                    WrongTopSeriesRepresentsTotal = "This operation can only be performed when the top series represents the totals of the others.";
                    WrongCAGRChartType = "Please select an appropriate chart type to display the CAGR.";
                    ChartIsNotAWaterfall = "Please select a Waterfall chart (or stacked waterfall chart).";
                    break;
                case "fr":
                    WrongWaterfallSelectionSmall = "Impossible de générer un Bridge pour la sélection courante. " +
                                                "Une des dimensions de la plage doit être supérieure à 2.";
                    WrongWaterfallSelectionInsufficientCells = "Impossible de générer un Bridge pour la sélection courante. " +
                                                            "Veuillez sélectionner au minimum trois cellules.";
                    WrongWaterfallSelectionLarge = "Impossible de générer un Bridge pour la sélection courante. " +
                                                "Une des dimensions de la plage doit être inférieure ou égale à 2.";
                    WrongWaterfallSelectionRange = "Impossible de générer un graphique pour la sélection courante. " +
                                                "Veuillez sélectionner une plage de cellules.";
                    WrongWaterfallSelectionNumeric = "Impossible de générer un graphique pour la sélection courante. " +
                                                    "Veuillez sélectionner des données numériques.";
                    WrongWaterfallSelectionMerged = "Impossible de générer un graphique lorsque la sélection contient des cellules fusionnées.";
                    WrongWaterfallSelectionTooMuchData = "Pour assurer une visibilité minimale, un Bridge ne peut représenter " +
                                                        "plus de 100 valeurs numériques.";
                    WrongWaterfallMultiSelection = "Impossible de générer un Bridge pour la sélection courante. " +
                                                    "Veuillez sélectionner une plage de cellules continue.";
                    WaterfallInconsistencyWarning = "Les données utilisées pour créer le Bridge sont peut-être erronées! " +
                                                    "La dernière valeur ne correspond pas aux données précédentes.";
                    WaterfallSeveralPossibilities = "Plusieurs représentations sont possibles pour les données utilisées. " +
                                                    "Si le résultat obtenu ne correspond pas à vos attentes, veuillez mettre en gras les résultats intermédiaires ainsi que la première et dernière colonne.";
                    WrongMarimekkoSelection = "Impossible de générer un Marimekko pour la sélection courante. " +
                                                "Veuillez insérer au minimum deux catégories, une série de données et une série de totaux.";
                    WrongMarimekkoMultiSelection = "Impossible de générer un Marimekko pour la sélection courante. " +
                                                    "Veuillez sélectionner une plage de cellules continue.";
                    WrongStackedWaterfallSelectionTooMuchData = "Pour assurer la lisibilité du graphique, un Bridge empilé ne peut contenir plus de 10 séries.";
                    WrongStackedWaterfall3Rows3Columns = "Un Bridge de 3 lignes ne peut contenir que 2 colonnes maximum.";
                    WrongStackedWaterfallSignMismatched = "LorviLin ne peut pas représenter de pilier/effet composé de données positives et négatives. " +
                                                            "Veuillez réorganiser vos séries pour obtenir uniquement du positif ou du négatif sur chaque ligne.";
                    WrongStackedWaterfallMultiSelection = "Impossible de générer un Bridge empilé pour la sélection courante. " +
                                                            "Veuillez sélectionner une plage de cellules continue.";
                    NoSmartFormatOnSpecialChart = "Le smart format ne s'applique pas aux graphiques spéciaux.";
                    // Uses the same five placeholders in the same positions as the English text,
                    // so one set of arguments formats both languages.
                    WaterfallsAndCAGRWereUpdated = "{2} graphique{3} mis à jour.\r\n({0} échelle{4} des ordonnées et {1}).";
                    // Split over three lines only for width; the two literals join into one
                    // sentence pair, the first ending with a space.
                    WrongUpdateSelectionNotAWaterfallOrCAGR =
                        "Ajuster l'échelle ne s'applique qu'aux graphiques de type Bridge construits depuis un classeur ouvert ou aux graphiques contenant un CAGR. " +
                        "Veuillez sélectionner un graphique approprié.";
                    NoChartSuccessfullyUpdated = "Aucune échelle de graphique ou CAGR n'a pu être mise à jour.";
                    NoChartOrCAGRToUpdate = "Il n'y a aucun graphique waterfall et aucun CAGR à mettre à jour dans ce classeur.";
                    WrongAddTotalDataLabelsToStackedChart = "Cette opération ne peut être appliquée qu'aux histogrammes empilés verticaux.";
                    WrongTopSeriesRepresentsTotal = "Cette opération ne peut être appliquée que lorsque la série du haut correspond au total des autres séries.";
                    WrongCAGRChartType = "Veuillez sélectionner un type de graphique approprié pour l'affichage du CAGR.";
                    ChartIsNotAWaterfall = "Veuillez sélectionner un graphique Waterfall (ou Waterfall empilé).";
                    break;
                default:
                    // Reached for null or any code other than "en" or "fr"; the message shows the
                    // value, or the word null, that was rejected.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
