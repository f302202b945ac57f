/*
 * Fills the static cross-referencing text fields on Messages, plus the outline pane title, with
 * English or French wording for the given language code. SetTranslations is a plain switch: "en"
 * and "fr" each assign the same nineteen members, so calling it again with the other code
 * overwrites every one of them. Any other code matches no case and assigns nothing, so the fields
 * keep whatever they held before. Supporting a new language means adding a case here and in each
 * sibling messages class.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class CrossReferencingMessages
    {
        public static void SetTranslations(string language)
        {
            // C# string switches compare ordinally and case-sensitively, so "en" matches but "EN"
            // or "en-US" does not. A null language also matches no case and returns without
            // throwing.
            switch (language)
            {
                case "en":
                    {
                        Messages.CrossReferencing.CrossReferencingPaneTitle = "Cross-reference";
                        Messages.CrossReferencing.Slide = "Slide";
                        Messages.CrossReferencing.Section = "Section";
                        Messages.CrossReferencing.Subsection = "Subsection";
                        Messages.CrossReferencing.InsertReferenceTo = "Insert reference to";
                        Messages.CrossReferencing.Preview = "Preview";
                        Messages.CrossReferencing.InvalidSelectionMessage = "A cross-reference cannot be inserted here.";
                        Messages.CrossReferencing.InvalidCustomFormatMessage = "The cross-reference format must not be empty.";
                        Messages.CrossReferencing.SelectionIsInTheMiddleOfAHyperlinkMessage = "A cross-reference cannot be inserted in the middle of a hyperlink.";
                        Messages.CrossReferencing.SubsectionNotYetSupported = "You cannot create a cross-reference for a subsection.";
                        Messages.CrossReferencing.DisplayOptions = "Display options";
                        Messages.CrossReferencing.Name = "Name";
                        Messages.CrossReferencing.SectionNumber = "Section number";
                        Messages.CrossReferencing.SlideNumber = "Slide number";
                        Messages.CrossReferencing.Custom = "Custom (create your own)";
                        // The #Name, #SectionNumber and #SlideNumber tokens appear unchanged in
                        // both languages. A translation must keep them exactly as written so they
                        // still match the formula syntax the tooltip describes.
                        Messages.CrossReferencing.SectionCustomTooltip =
                            "In the formula, #Name is replaced by the name of the section, #SectionNumber by its number and #SlideNumber by the slide number.";
                        Messages.CrossReferencing.SlideCustomTooltip = "In the formula, #Name is replaced by the name of the slide and #SlideNumber by the slide number.";
                        Messages.CrossReferencing.InvalidReference = "Invalid reference";
                        // This member belongs to the NewOutline group rather than
                        // CrossReferencing, yet it changes language together with the
                        // cross-reference texts whenever this method runs.
                        Messages.NewOutline.PaneTitle = "(WIP) Outline";
                    }

                    break;
                // The French branch lists the members in the same order as the English one, which
                // makes it easy to check by eye that none is missing. A member left out here would
                // keep its English text after switching to French.
                case "fr":
                    {
                        Messages.CrossReferencing.CrossReferencingPaneTitle = "Renvoi";
                        Messages.CrossReferencing.Slide = "Diapositive";
                        Messages.CrossReferencing.Section = "Section";
                        Messages.CrossReferencing.Subsection = "Sous-section";
                        Messages.CrossReferencing.InsertReferenceTo = "Insérer un renvoi vers";
                        Messages.CrossReferencing.Preview = "Aperçu";
                        Messages.CrossReferencing.InvalidSelectionMessage = "Impossible d'insérer un renvoi ici.";
                        Messages.CrossReferencing.InvalidCustomFormatMessage = "Le format personnalisé ne doit pas être vide.";
                        Messages.CrossReferencing.SelectionIsInTheMiddleOfAHyperlinkMessage = "Un renvoi ne peut pas être inséré au milieu d'un hyperlien.";
                        Messages.CrossReferencing.SubsectionNotYetSupported = "Vous ne pouvez pas créer de renvoi pour une sous-section.";
                        Messages.CrossReferencing.DisplayOptions = "Options d'affichage";
                        Messages.CrossReferencing.Name = "Nom";
                        Messages.CrossReferencing.SectionNumber = "Numéro de section";
                        Messages.CrossReferencing.SlideNumber = "Numéro de diapositive";
                        Messages.CrossReferencing.Custom = "Personnalisé";
                        Messages.CrossReferencing.SectionCustomTooltip =
                            "Dans la formule, #Name est remplacé par le nom de la section, #SectionNumber par son numéro, et #SlideNumber par le numéro de diapositive.";
                        Messages.CrossReferencing.SlideCustomTooltip =
                            "Dans la formule, #Name est remplacé par le nom de la diapositive, et #SlideNumber par le numéro de diapositive.";
                        Messages.CrossReferencing.InvalidReference = "Référence invalide";
                        Messages.NewOutline.PaneTitle = "(WIP) plan";
                    }

                    break;
            }
        }
    }
}
