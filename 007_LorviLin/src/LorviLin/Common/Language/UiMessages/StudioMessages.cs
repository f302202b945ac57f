/*
 * Supplies the labels and errors for a dialog that inserts guides from columns, rows, gutters and
 * margins, in English or French. The constructor sets every property from one switch on the
 * language code. Any code other than "en" or "fr" throws. All properties are get-only except
 * OneSlideOnly.
 */
using System;
namespace LorviLin.Common.Language.UiMessages
{
    public class StudioMessages
    {
        public string ErrorTitle { get; }
        /// <summary>
        /// ErrorTitle pairs with InvalidInputs or OneSlideOnly as a title and body.
        /// </summary>
        public string InvalidInputs { get; }
        public string InsertGuides { get; }
        public string Columns { get; }
        public string Rows { get; }
        public string Margins { get; }
        public string Preferences { get; }
        public string Gutter { get; }
        public string Number { get; }
        /// <summary>
        /// These four margin labels go with UniqueMargin, the "Same margins" choice.
        /// </summary>
        public string Top { get; }
        public string Left { get; }
        public string Bottom { get; }
        public string Right { get; }
        public string UniqueMargin { get; }
        /// <summary>
        /// This is the only property with a public setter, so it alone can be replaced after
        /// construction.
        /// </summary>
        public string OneSlideOnly { get; set; }
        public StudioMessages(string language)
        {
            switch (language)
            {
                case "en":
                    ErrorTitle = "Error";
                    InvalidInputs = "Wrong input. Please check your parameters.";
                    InsertGuides = "Insert guides";
                    Columns = "Columns";
                    Rows = "Rows";
                    Margins = "Margins";
                    Preferences = "Preferences";
                    Gutter = "Gutter";
                    Number = "Number";
                    Top = "Top";
                    Left = "Left";
                    Bottom = "Bottom";
                    Right = "Right";
                    UniqueMargin = "Same margins";
                    OneSlideOnly = "You must select one slide only.";
                    break;
                case "fr":
                    ErrorTitle = "Erreur";
                    InvalidInputs = "Entrées invalides. Merci de vérifier les paramètres";
                    InsertGuides = "Insérer des guides";
                    Columns = "Colonnes";
                    Rows = "Lignes";
                    Margins = "Marges";
                    Preferences = "Préférences";
                    Gutter = "Gouttières";
                    Number = "Nombre";
                    // The French label for Top is "Haute".
                    Top = "Haute";
                    Left = "Gauche";
                    Bottom = "Bas";
                    Right = "Droite";
                    UniqueMargin = "Marges identiques";
                    OneSlideOnly = "Merci de ne sélectionner qu'une seule diapositive.";
                    break;
                default:
                    // Null and unsupported codes both throw, and "null" is spelled out in the
                    // message.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
