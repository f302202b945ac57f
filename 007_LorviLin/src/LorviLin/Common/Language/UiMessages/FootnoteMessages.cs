/*
 * Gathers the footnote feature's texts for one language into a tree: error strings on the root,
 * plus a tab group and an onboarding group. The onboarding group splits further into insert,
 * customize and refresh groups. Building the root builds the whole tree, and each node runs its
 * own "en"/"fr" switch on the same code, so any other code throws. The children are built before
 * the root's switch, so a bad code fails in the first child constructor. Two tab texts are static,
 * so they are shared by every instance and set again by each new TabMessages.
 */
using System;
namespace LorviLin.Common.Language.UiMessages
{
    public class FootnoteMessages
    {
        public string ErrorMultipleShapesSelected { get; }
        public string ErrorNoShapeSelected { get; }
        public string ErrorSelectedShapeCannotContainText { get; }
        public string ErrorCannotInsertFootnoteIntoFootnoteShape { get; }
        public string SmartArtNotSupported { get; }
        /// <summary>
        /// The tab and onboarding groups are get-only and set once, so they always hold the
        /// language passed to this constructor.
        /// </summary>
        public TabMessages Tab { get; }
        public FootnoteOnBoardingMessages OnBoarding { get; }
        public string FootnoteCannotBeInsertedInsideAFootnoteSuperscript { get; }
        public FootnoteMessages(string language)
        {
            // These run before the switch below. An unknown or null language is therefore rejected
            // by the TabMessages constructor, with the same ArgumentException and parameter name,
            // before any error string here is set.
            Tab = new TabMessages(language);
            OnBoarding = new FootnoteOnBoardingMessages(language);
            switch (language)
            {
                case "en":
                    ErrorMultipleShapesSelected = "Please select only one shape.";
                    ErrorNoShapeSelected = "Please select a shape.";
                    ErrorSelectedShapeCannotContainText = "Please select a shape that can contain text.";
                    ErrorCannotInsertFootnoteIntoFootnoteShape = "Please select a shape other than the footnote shape.";
                    SmartArtNotSupported = "Footnotes feature does not support SmartArt.";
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
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }

        /// <summary>
        /// Holds the footnote tab's labels. Most are instance values set once, but LineBreakToolTip
        /// and Back are static.
        /// </summary>
        public class TabMessages
        {
            public string Title { get; }
            public string SelectNewShape { get; }
            public string PickShapeCallToAction { get; }
            public string Format { get; }
            public string FirstFootnotePreview { get; }
            public string SecondFootnotePreview { get; }
            public string Options { get; }
            public string LineBreak { get; }
            /// <summary>
            /// This is static, with a public setter. Every TabMessages and any other code see one
            /// shared value, and it holds whichever language was constructed last.
            /// </summary>
            public static string LineBreakToolTip { get; set; }
            public string Preview { get; }
            /// <summary>
            /// This is shared static state like LineBreakToolTip. Building an "en" TabMessages
            /// after an "fr" one switches this label back to English for all readers.
            /// </summary>
            public static string Back { get; set; }
            public TabMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        Title = "Footnotes";
                        SelectNewShape = "Select a new shape";
                        PickShapeCallToAction = "Pick a footnote shape";
                        Format = "Format";
                        // These preview strings carry their own "(1)" and "(2)" markers, so the
                        // format preview shows numbered sample notes with no numbering added
                        // elsewhere.
                        FirstFootnotePreview = "(1) First footnote";
                        SecondFootnotePreview = "(2) Second footnote";
                        Options = "Options";
                        LineBreak = "Line break for each footnote";
                        // This assignment changes the static value for the whole process, not just
                        // this instance. If the constructor throws for an unknown code, neither
                        // static is touched.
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
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// This group has no switch of its own. It checks the language only through its three child
        /// constructors.
        /// </summary>
        public class FootnoteOnBoardingMessages
        {
            public FootnoteOnBoardingInsertMessages Insert { get; }
            public FootnoteOnBoardingCustomizeMessages Customize { get; }
            public FootnoteOnBoardingRefreshMessages Refresh { get; }
            public FootnoteOnBoardingMessages(string language)
            {
                // Insert is built first, so it is the one that throws for an unknown code, and
                // Customize and Refresh are never created.
                Insert = new FootnoteOnBoardingInsertMessages(language);
                Customize = new FootnoteOnBoardingCustomizeMessages(language);
                Refresh = new FootnoteOnBoardingRefreshMessages(language);
            }
            public class FootnoteOnBoardingInsertMessages
            {
                public string Title { get; }
                public string Description { get; }
                public FootnoteOnBoardingInsertMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            // The insert and refresh tips share this same title in both languages.
                            // Only their descriptions differ.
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
            }
            /// <summary>
            /// Besides title and description, this tip carries an Action label, the text for its
            /// "Open Options" button.
            /// </summary>
            public class FootnoteOnBoardingCustomizeMessages
            {
                public string Title { get; }
                public string Description { get; }
                public string Action { get; }
                public FootnoteOnBoardingCustomizeMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            Title = "Customize your footnote template!";
                            // The value is split across two source lines only. It is one string
                            // with no line break in it.
                            Description =
                                "Access the Options pane to modify the shape, formatting and other preferences of your footnote template.";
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
            }
            /// <summary>
            /// Holds the tip that points to the refresh dropdown. It is built last in the
            /// onboarding group.
            /// </summary>
            public class FootnoteOnBoardingRefreshMessages
            {
                public string Title { get; }
                public string Description { get; }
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
            }
        }
    }
}
