/*
 * Holds the glossary-slide texts for one interface language, chosen once in the constructor. The
 * language code is "en" or "fr". Any other code throws instead of falling back to a default
 * language. Callers read the properties after construction, so one instance serves one language
 * for its whole life.
 */
using System;
namespace LorviLin.Common.Language.UiMessages
{
    public class AbbreviationsGlossaryMessages
    {
        /// <summary>
        /// Each property has a public setter, so a caller can overwrite a text after construction.
        /// The constructor only sets the starting values.
        /// </summary>
        public string SlideTitle { get; set; }
        public string AbbreviationColumnTitle { get; set; }
        public string DefinitionColumnTitle { get; set; }
        public string NoAbbreviationsFoundInPresentation { get; set; }
        public string NoDefinitionFound { get; set; }
        public string StartSearchingAndDefiningAbbreviations { get; set; }
        public string ResetGlossarySlidesTitle { get; set; }
        public string ResetGlossarySlidesDescription { get; set; }
        public string Reset { get; set; }
        public AbbreviationsGlossaryMessages(string language)
        {
            // The match is exact and case-sensitive. "EN" or "fr-FR" go to the default branch and
            // throw.
            switch (language)
            {
                case "en":
                    SlideTitle = "Glossary";
                    AbbreviationColumnTitle = "Abbreviation";
                    DefinitionColumnTitle = "Definition";
                    NoAbbreviationsFoundInPresentation = "The presentation does not contain any abbreviations.";
                    NoDefinitionFound = "Unable to figure out a definition";
                    StartSearchingAndDefiningAbbreviations = "Searching and defining abbreviations...";
                    ResetGlossarySlidesTitle = "Reset Glossary Slides?";
                    // The \n breaks the reset description into two lines wherever the text is
                    // shown.
                    ResetGlossarySlidesDescription = "Glossary slides will be reset.\nAny changes you have made will be lost.";
                    Reset = "Reset";
                    break;
                case "fr":
                    SlideTitle = "Glossaire";
                    AbbreviationColumnTitle = "Abréviation";
                    DefinitionColumnTitle = "Définition";
                    NoAbbreviationsFoundInPresentation = "La présentation ne contient aucune abréviation.";
                    NoDefinitionFound = "Impossible de trouver une définition";
                    StartSearchingAndDefiningAbbreviations = "Recherche et définition des abréviations...";
                    ResetGlossarySlidesTitle = "Réinitialiser les diapositives de glossaire ?";
                    ResetGlossarySlidesDescription = "Les diapositives de glossaire vont être réinitialisées.\nLes modifications apportées à ces diapositives seront perdues.";
                    Reset = "Réinitialiser";
                    break;
                default:
                    // A null language also lands here, because a null string matches no case
                    // label. The ?? turns it into "Unknown value null" rather than a message that
                    // ends in nothing.
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }
    }
}
