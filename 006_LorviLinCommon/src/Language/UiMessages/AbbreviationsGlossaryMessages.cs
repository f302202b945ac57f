/*
 * Holds the text for the abbreviations glossary feature: the title and column headers of a
 * generated slide, status and error messages, and a reset confirmation. One instance carries one
 * language, chosen in the constructor. The language code must be exactly "en" or "fr"; any other
 * value throws, so the caller has to pass a supported code. The properties have public setters, so
 * a caller can replace any string after construction.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class AbbreviationsGlossaryMessages
    {
        /// <summary>
        /// The slide title and the two column titles are labels for the glossary slide itself. The
        /// remaining properties are messages and dialog text.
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

        /// <summary>
        /// Fills all nine properties for "en" or "fr". The match is exact and case-sensitive, so
        /// "EN" or "fr-FR" reach the default branch and throw.
        /// </summary>
        public AbbreviationsGlossaryMessages(string language)
        {
            switch (language)
            {
                case "en":
                    this.SlideTitle = "Glossary";
                    this.AbbreviationColumnTitle = "Abbreviation";
                    this.DefinitionColumnTitle = "Definition";


                    this.NoAbbreviationsFoundInPresentation = "The presentation does not contain any abbreviations.";
                    this.NoDefinitionFound = "Unable to figure out a definition";
                    this.StartSearchingAndDefiningAbbreviations = "Searching and defining abbreviations...";
                    this.ResetGlossarySlidesTitle = "Reset Glossary Slides?";
                    // The embedded \n splits the description into two lines, one stating the reset
                    // and one warning that edits are lost.
                    this.ResetGlossarySlidesDescription = "Glossary slides will be reset.\nAny changes you have made will be lost.";
                    this.Reset = "Reset";

                    break;

                case "fr":
                    this.SlideTitle = "Glossaire";
                    this.AbbreviationColumnTitle = "Abréviation";
                    this.DefinitionColumnTitle = "Définition";

                    this.NoAbbreviationsFoundInPresentation = "La présentation ne contient aucune abréviation.";
                    this.NoDefinitionFound = "Impossible de trouver une définition";
                    this.StartSearchingAndDefiningAbbreviations = "Recherche et définition des abréviations...";
                    this.ResetGlossarySlidesTitle = "Réinitialiser les diapositives de glossaire ?";
                    // The French text keeps the same two-line split as the English one.
                    this.ResetGlossarySlidesDescription = "Les diapositives de glossaire vont être réinitialisées.\nLes modifications apportées à ces diapositives seront perdues.";
                    this.Reset = "Réinitialiser";

                    break;

                default:
                    // For a null language the message reads "Unknown value null", and the
                    // parameter name is given as "language".
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }
    }
}
