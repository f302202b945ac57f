/*
 * Holds the text for the footnotes feature in a tree of nested objects. The top level has the
 * selection errors, Tab has the labels of the footnote pane, and OnBoarding has three step
 * objects, Insert, Customize and Refresh. The outer constructor builds Tab and OnBoarding before
 * setting its own strings, and each nested constructor checks the language itself. Each level
 * accepts only "en" or "fr" and throws ArgumentException otherwise. Most strings are get-only per
 * instance. Two Tab strings are static with public setters, so building an instance in one
 * language changes them for every instance.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Class FootnoteMessages.
    /// </summary>
    public class FootnoteMessages
    {
        /// <summary>
        /// Tab is built first, so an unsupported language makes the TabMessages constructor throw
        /// before this object's own switch runs. The exception has the same message and parameter
        /// name.
        /// </summary>
        public FootnoteMessages(string language)
        {
            Tab = new TabMessages(language);
            OnBoarding = new FootnoteOnBoardingMessages(language);

            switch (language)
            {
                case "en":
                    // The first four errors check the selection: exactly one shape, a shape at
                    // all, a shape that can hold text, and a shape other than the footnote shape.
                    ErrorMultipleShapesSelected = "Please select only one shape.";
                    ErrorNoShapeSelected = "Please select a shape.";
                    ErrorSelectedShapeCannotContainText = "Please select a shape that can contain text.";
                    ErrorCannotInsertFootnoteIntoFootnoteShape = "Please select a shape other than the footnote shape.";
                    // This error handles SmartArt separately from the selection checks above.
                    SmartArtNotSupported = "Footnotes feature does not support SmartArt.";
                    // Kept apart from the selection errors; it is the message for an insert inside
                    // an existing footnote superscript.
                    FootnoteCannotBeInsertedInsideAFootnoteSuperscript = "Cannot insert a footnote inside a footnote.";
                    break;
                case "fr":
                    ErrorMultipleShapesSelected = "Veuillez sélectionner une seule forme.";
                    ErrorNoShapeSelected = "Veuillez sélectionner une forme.";
                    ErrorSelectedShapeCannotContainText = "Veuillez sélectionner une forme pouvant contenir du texte.";
                    ErrorCannotInsertFootnoteIntoFootnoteShape = "Veuillez sélectionner une forme autre que celle de pied de page.";
                    SmartArtNotSupported = "Les notes de bas de page ne prennent pas en charge les SmartArt.";
                    FootnoteCannotBeInsertedInsideAFootnoteSuperscript = "Impossible d'insérer une note de pied de page dans une autre.";
                    break;
                default:
                    // This is reached only after Tab and OnBoarding have been built without error.
                    // Because those constructors throw first for any unsupported value, it never
                    // runs for a code the nested classes reject.
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }

        public string ErrorMultipleShapesSelected { get; }

        public string ErrorNoShapeSelected { get; }

        public string ErrorSelectedShapeCannotContainText { get; }

        public string ErrorCannotInsertFootnoteIntoFootnoteShape { get; }

        public string SmartArtNotSupported { get; }

        /// <summary>
        /// Tab and OnBoarding are set only in the constructor and carry the same language as this
        /// object.
        /// </summary>
        public TabMessages Tab { get; }

        public FootnoteOnBoardingMessages OnBoarding { get; }
        public string FootnoteCannotBeInsertedInsideAFootnoteSuperscript { get; }

        /// <summary>
        /// Holds the labels of the footnotes pane: the shape picker, the format preview, the
        /// options and navigation.
        /// </summary>
        public class TabMessages
        {
            /// <summary>
            /// Sets every label for "en" or "fr". LineBreakToolTip and Back are static, so each
            /// construction replaces the shared value that every instance sees.
            /// </summary>
            public TabMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        Title = "Footnotes";
                        SelectNewShape = "Select a new shape";
                        PickShapeCallToAction = "Pick a footnote shape";
                        Format = "Format";
                        // The two preview strings show how numbered footnotes look, as "(1)" and
                        // "(2)" entries.
                        FirstFootnotePreview = "(1) First footnote";
                        SecondFootnotePreview = "(2) Second footnote";
                        Options = "Options";
                        LineBreak = "Line break for each footnote";
                        // The tooltip explains the line-break option above it.
                        LineBreakToolTip = "Enable line break after inserting a new footnote";
                        Preview = "Preview";
                        Back = "Back";

                        break;
                    case "fr":
                        Title = "Notes de bas de page";
                        SelectNewShape = "Sélectionner une nouvelle forme";
                        PickShapeCallToAction = "Veuillez choisir une forme de notes de bas de page";
                        Format = "Format";
                        FirstFootnotePreview = "(1) Première note";
                        SecondFootnotePreview = "(2) Seconde note";
                        Options = "Options";
                        LineBreak = "Retourner à la ligne pour chaque note de bas de page";
                        LineBreakToolTip = "Activer le retour à la ligne après l'insertion d'une nouvelle note de bas de page";
                        Preview = "Aperçu";
                        Back = "Retour";

                        break;
                    default:
                        // For null the message reads "Unknown value null". The outer
                        // FootnoteMessages constructor lets this exception propagate.
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }
            }

            public string Title { get; }

            public string SelectNewShape { get; }

            public string PickShapeCallToAction { get; }

            public string Format { get; }

            public string FirstFootnotePreview { get; }

            public string SecondFootnotePreview { get; }

            public string Options { get; }

            public string LineBreak { get; }

            /// <summary>
            /// This static property is shared by all instances. Building a French TabMessages after
            /// an English one leaves French text here for both.
            /// </summary>
            public static string LineBreakToolTip { get; set; }

            public string Preview { get; }

            /// <summary>
            /// Static like LineBreakToolTip, so it holds the language of the most recently built
            /// TabMessages.
            /// </summary>
            public static string Back { get; set; }
        }

        /// <summary>
        /// Groups the three onboarding steps. The steps are built in the order Insert, Customize,
        /// Refresh, which differs from the order the properties are declared.
        /// </summary>
        public class FootnoteOnBoardingMessages
        {
            /// <summary>
            /// There is no switch here; each step object checks the language and throws for an
            /// unsupported value, with Insert checked first.
            /// </summary>
            public FootnoteOnBoardingMessages(string language)
            {
                Insert = new FootnoteOnBoardingInsertMessages(language);
                Customize = new FootnoteOnBoardingCustomizeMessages(language);
                Refresh = new FootnoteOnBoardingRefreshMessages(language);
            }

            public FootnoteOnBoardingInsertMessages Insert { get; }

            public FootnoteOnBoardingCustomizeMessages Customize { get; }

            public FootnoteOnBoardingRefreshMessages Refresh { get; }
            
            /// <summary>
            /// The first onboarding step tells the user where to add a footnote.
            /// </summary>
            public class FootnoteOnBoardingInsertMessages
            {
                public FootnoteOnBoardingInsertMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            // The Insert and Refresh steps use the same title and differ only in
                            // their description.
                            Title = "Footnotes for PowerPoint!";
                            Description = "Add footnotes using the Insert dropdown.";
                            break;
                        case "fr":
                            Title = "Notes de bas de page dans PowerPoint !";
                            Description = "Ajoutez des notes de bas de page via le menu Insérer.";
                            break;
                        default:
                            throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                    }
                }

                public string Title { get; }

                public string Description { get; }
            }

            /// <summary>
            /// The refresh step explains how to keep footnotes up to date.
            /// </summary>
            public class FootnoteOnBoardingRefreshMessages
            {
                public FootnoteOnBoardingRefreshMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            Title = "Footnotes for PowerPoint!";
                            Description = "Keep them updated with the Refresh dropdown as your content evolves.";
                            break;
                        case "fr":
                            Title = "Notes de bas de page dans PowerPoint !";
                            Description = "Lorsque votre contenu change, utilisez le bouton Rafraîchir pour les mettre à jour.";
                            break;
                        default:
                            throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                    }
                }

                public string Title { get; }

                public string Description { get; }
            }

            /// <summary>
            /// The customization step is the only one with an Action, the label of a button that
            /// opens the options.
            /// </summary>
            public class FootnoteOnBoardingCustomizeMessages
            {
                public FootnoteOnBoardingCustomizeMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            Title = "Customize your footnote template!";
                            // The description points to the Options pane, where the shape and
                            // formatting of the footnote template are set.
                            Description = "Access the Options pane to modify the shape, formatting and other preferences of your footnote template.";
                            Action = "Open Options";
                            break;
                        case "fr":
                            Title = "Personnalisez votre modèle de note de bas de page !";
                            Description = "Accédez au volet Options pour modifier la forme, le formatage et autres préférences de votre modèle de note de bas de page.";
                            Action = "Ouvrir les options";
                            break;
                        default:
                            throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                    }
                }

                public string Title { get; }

                public string Description { get; }

                public string Action { get; }
            }
        }
    }
}
