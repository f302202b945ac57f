/*
 * Builds the chart data label texts for one language when constructed. The switch fills every
 * readonly field for "en" or "fr" and returns, so the closing throw is reached only for another
 * code or null. The object cannot change after the constructor, so switching language needs a new
 * instance.
 */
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

		/// <summary>
		/// Nine position texts, assigned in the same order in both cases. Callers should key on the
		/// field rather than the text, since the French wording is not word for word (BestFit is
		/// "Ajuster").
		/// </summary>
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
		/// Initialize object
		/// </summary>
		public  ChartLabelingMessages(string language)
		{
			// Adding a field means assigning it in both cases; a readonly string left out of one
			// case stays null for that language.
			switch (language)
			{
				case "en":
					SeriesCanNotBeLabeled = "Data labels cannot be attached to the data of the selected chart.";
					WrongAddress = "Wrong address.";
					WrongRangeSize = "The size of the selected range does not match the size of the data series.";
					SelectSingleCell = "Please select a single cell.";
					WrongWb = "Data labels cannot contain links to other workbooks. Please select a different range.";

					ChartDeleted = "The chart you are trying to modify has been deleted.";

					Above = "Above";
					Below = "Below";
					Left = "Left";
					Right = "Right";
					Center = "Centered";
					InsideBase = "Inside Base";
					InsideEnd = "Inside End";
					OutsideEnd = "Outside End";
					BestFit = "Best Fit";
					return;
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
					return;
			}
			// A null language matches no case and falls through to here, where it is printed as
			// "null"; the second argument names the parameter.
			throw new System.ArgumentException("Unknown value: " + (language ?? "null"), "language");
		}
	}
}
