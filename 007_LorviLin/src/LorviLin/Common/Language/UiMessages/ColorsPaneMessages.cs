using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Texts of the PowerPoint colours pane.
    /// </summary>
    public class ColorsPaneMessages
    {
        public ColorsPaneMessages(string language)
        {
            switch (language)
            {
                case Constants.Wording.EnglishLanguage:
                    NoShapesSelected = "Please select at least one shape.";
                    NoTextSelected = "Please select some text.";
                    ChartsNotSupported = "Charts are not supported.";
                    CannotOutlineTable = "A table cannot be outlined.";
                    MoreColors = "More colors";
                    LessColors = "Less colors";
                    break;
                case Constants.Wording.FrenchLanguage:
                    NoShapesSelected = "Veuillez sélectionner au moins une forme.";
                    NoTextSelected = "Veuillez sélectionner du texte.";
                    ChartsNotSupported = "Les graphiques ne sont pas pris en charge.";
                    CannotOutlineTable = "Un tableau ne peut pas recevoir de contour.";
                    MoreColors = "Plus de couleurs";
                    LessColors = "Moins de couleurs";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }

        public string NoShapesSelected { get; }
        public string NoTextSelected { get; }
        public string ChartsNotSupported { get; }
        public string CannotOutlineTable { get; }
        public string MoreColors { get; }
        public string LessColors { get; }
    }
}
