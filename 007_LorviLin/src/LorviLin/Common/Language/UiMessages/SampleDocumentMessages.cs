/*
 * Holds the text placed into a sample validation presentation: slide titles, placeholder body
 * text, and per-slide notes telling the reviewer what to check, in English or French. The
 * constructor picks the language once and fills the get-only properties, so an instance is
 * read-only afterwards. Multi-line values are built by joining lines with Environment.NewLine,
 * which is "\r\n" on Windows and "\n" elsewhere. The footnote example text is the exception and
 * uses a literal "\n". An unsupported language throws during construction, so callers never
 * receive a partly filled object.
 */
using System;
using System.Linq;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// All properties are get-only auto-properties assigned only in the constructor. A property
    /// that a language branch skips stays null for that language.
    /// </summary>
    public class SampleDocumentMessages
    {
        public string CoverReminder { get; }
        public string PresentationTitle { get; }
        public string DefaultFormat { get; }
        public string TextLevels { get; }
        /// <summary>
        /// Holds five lines, one per text level, separated by Environment.NewLine in both
        /// languages.
        /// </summary>
        public string BulletRangeText { get; }
        public string DefaultShapes { get; }
        public string LorviLinShapes { get; }
        /// <summary>
        /// DefaultTextBoxText, DefaultShapeText and DefaultLineText put literal double quotes
        /// around the menu names they cite.
        /// </summary>
        public string DefaultTextBoxText { get; }
        public string DefaultShapeText { get; }
        public string DefaultLineText { get; }
        public string TablesFormatting { get; }
        public string ColorTheme { get; }
        public string DefaultChartColors { get; }
        public string Print { get; }
        public string PrintText { get; }
        public string SlideLayouts { get; }
        /// <summary>
        /// These section and subsection names are test values, and their own text says they exist
        /// to check formatting with long names.
        /// </summary>
        public string SectionWithLongName { get; }
        public string SubSectionWithStandardName { get; }
        public string SubSectionWithLongName { get; }
        public string SubSectionForComparison { get; }
        public string ThirdLevelSectionWithLongName { get; }
        public string Appendix { get; }
        public string FirstAppendix { get; }
        public string CommentsInfo { get; }
        /// <summary>
        /// Every *CheckInfo value has the same layout: a heading line, a prompt line asking the
        /// reader to check, then one dash-prefixed line per item to check.
        /// </summary>
        public string CoverSlideCheckInfo { get; }
        public string InstructionsSlideText { get; }
        public string DividerSlideCheckInfo { get; }
        public string DefaultSlideFormatCheckInfo { get; }
        public string TextLevelsSlideCheckInfo { get; }
        public string DefaultShapesSlideCheckInfo { get; }
        public string TablesFormattingSlideCheckInfo { get; }
        public string LorviLinShapesSlideCheckInfo { get; }
        public string ColorThemeSlideCheckInfo { get; }
        public string DefaultChartColorsSlideCheckInfo { get; }
        /// <summary>
        /// DefaultChartColorsSlideNoteInfo starts with a "Note" heading line followed by prose
        /// rather than a check list.
        /// </summary>
        public string DefaultChartColorsSlideNoteInfo { get; }
        public string PrintSlideCheckInfo { get; }
        public string LayoutsSlideCheckInfo { get; }
        public string AppendixSlideCheckInfo { get; }
        public string TocSlideCheckInfo { get; }
        public string Footnotes { get; }
        public string FootnotesSlideCheckInfo { get; }
        /// <summary>
        /// FootnotesSlideText holds two example footnotes joined by a literal "\n", and each
        /// footnote contains one U+200E left-to-right mark. FootnotesShapeText is a single short
        /// line.
        /// </summary>
        public string FootnotesSlideText { get; }
        public string FootnotesShapeText { get; }


        /// <summary>
        /// Selects the branch by an exact, case-sensitive match on language and assigns every
        /// property in it. Anything other than "en" or "fr" throws, so a returned instance always
        /// carries one supported language.
        /// </summary>
        public SampleDocumentMessages(string language)
        {
            // String switch cases use ordinal equality, so "EN" or "fr-FR" do not match and reach
            // the default branch.
            switch (language)
            {
                // English branch. All values are literals or concatenations of literals and
                // Environment.NewLine, so assignment order here does not matter.
                case "en":
                    CoverReminder = "Cover reminder";
                    PresentationTitle = "Presentation Title";
                    DefaultFormat = "Default Format";
                    TextLevels = "Text levels";
                    // Four Environment.NewLine separators yield five lines, from "First text
                    // level" to "Fifth text level". On Windows the value therefore contains four
                    // "\r\n" pairs.
                    BulletRangeText = "First text level" + Environment.NewLine +
                    "Second text level" + Environment.NewLine +
                    "Third text level" + Environment.NewLine +
                    "Fourth text level" + Environment.NewLine +
                    "Fifth text level";
                    DefaultShapes = "Default textbox, shape and line";
                    LorviLinShapes = "Shape styles";
                    // Each "\"" piece adds one literal double quote, so the result reads: Please
                    // check default text box format (created from "Textbox" in "Insert" tab).
                    DefaultTextBoxText = "Please check default text box format (created from " + "\"" + "Textbox" + "\"" + " in " + "\"" + "Insert" + "\"" + " tab)";
                    DefaultShapeText = "Please check default shape format (created from " + "\"" + "Shapes" + "\"" + " in " + "\"" + "Insert" + "\"" + " tab)";
                    DefaultLineText = "Please check default line format (created from " + "\"" + "Shapes" + "\"" + " in " + "\"" + "Insert" + "\"" + " tab)";
                    TablesFormatting = "LorviLin tables formatting";
                    ColorTheme = "Color theme";
                    DefaultChartColors = "Default PPT chart colors" + "(linked to color theme)";
                    Print = "Print";
                    PrintText = "Please print this page";
                    SlideLayouts = "Slide Layouts";
                    SectionWithLongName = "Section with a very long name to check if formatting is correct";
                    SubSectionWithStandardName = "Subsection with a standard-length name";
                    SubSectionWithLongName = "Subsection with a very long name to check if formatting is correct";
                    SubSectionForComparison = "Another subsection for comparison";
                    ThirdLevelSectionWithLongName = "Third level section with a very long name to check if formatting is correct";
                    Appendix = "Appendix";
                    FirstAppendix = "First appendix";
                    Footnotes = "Footnotes";
                    // A heading line plus one dash line, joined by Environment.NewLine.
                    CommentsInfo = "Any comments?" + Environment.NewLine +
                        "- Insert your comments here";
                    // An example of the shared check layout: four lines, made up of the title
                    // "Cover Slide", the prompt "Please check:", and two dash items.
                    CoverSlideCheckInfo = "Cover Slide" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Cover format (text site, text boxes position, alignment etc.)," + Environment.NewLine +
                        "- Content repeated on each slide.";
                    // Two sentences on two lines. This is the one instructional body text in the
                    // class rather than a check list.
                    InstructionsSlideText = "Each slide of this document has been designed to validate a part of the template that will be integrated in LorviLin." + Environment.NewLine +
                        "Please read the side notes of each slide, review and share feedback in the comment area.";
                    // DividerSlideCheckInfo, AppendixSlideCheckInfo and TocSlideCheckInfo check
                    // the same two things, slide format and content presented, and differ mainly
                    // in their heading line.
                    DividerSlideCheckInfo = "Section divider" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Slide format (text size, text boxes position, alignment etc.)," + Environment.NewLine +
                        "- Content presented.";
                    DefaultSlideFormatCheckInfo = "Default slide format" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Headers and footers format and content," + Environment.NewLine +
                        "- Section and subsection reminders (content presented, format + position).";
                    // Five lines: the heading, the prompt, and three dash items. The
                    // default-shapes, tables and shape-styles notes add a fourth item about line
                    // weight and color, so each of those has six lines.
                    TextLevelsSlideCheckInfo = "Text levels" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Font family, size and color," + Environment.NewLine +
                        "- Indentation and vertical spacing," + Environment.NewLine +
                        "- Bullet points.";
                    DefaultShapesSlideCheckInfo = "Default, textbox, shape and line" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Font family, size and color," + Environment.NewLine +
                        "- Indentation and vertical spacing," + Environment.NewLine +
                        "- Bullet points," + Environment.NewLine +
                        "- Line weight and color.";
                    TablesFormattingSlideCheckInfo = "Tables" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Font family, size and color," + Environment.NewLine +
                        "- Indentation and vertical spacing," + Environment.NewLine +
                        "- Bullet points," + Environment.NewLine +
                        "- Line weight and color.";
                    LorviLinShapesSlideCheckInfo = "Shape styles" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Font family, size and color," + Environment.NewLine +
                        "- Indentation and vertical spacing," + Environment.NewLine +
                        "- Bullet points," + Environment.NewLine +
                        "- Line weight and color.";
                    ColorThemeSlideCheckInfo = "Color theme" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Color code," + Environment.NewLine +
                        "- Color order.";
                    // Has a single item, so this value has three lines. The separate note assigned
                    // next qualifies it.
                    DefaultChartColorsSlideCheckInfo = "Default PPT chart colors" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Chart colors";
                    // The second and third sentences are joined without Environment.NewLine, so
                    // they share one line. The value has four lines in total: "Note", the first
                    // sentence, the joined sentences, and the last sentence.
                    DefaultChartColorsSlideNoteInfo = "Note" + Environment.NewLine +
                        "These are only the styles for charts produced within PowerPoint." + Environment.NewLine +
                        "We don’t set charts format in PowerPoint." +
                        "Please check colors only. " + Environment.NewLine +
                        "Charts produced in Excel and imported into PowerPoint will retain the style seen in the Excel validation document.";
                    PrintSlideCheckInfo = "Printing test" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Slide size," + Environment.NewLine +
                        "- Colors.";
                    LayoutsSlideCheckInfo = "Slide layout" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Placeholders format, size and alignment";
                    AppendixSlideCheckInfo = "Appendix" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Slide format (text size, textboxes position, alignment etc.)," + Environment.NewLine +
                        "- Content presented.";
                    TocSlideCheckInfo = "Table of contents" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Slide format (text size, textboxes position, alignment etc.)," + Environment.NewLine +
                        "- Content presented.";
                    FootnotesSlideCheckInfo = "Footnotes" + Environment.NewLine +
                        "Please check:" + Environment.NewLine +
                        "- Positioning, shape and format of footnotes textbox (e.g., line break, background colour)" + Environment.NewLine +
                        "- Font, colour and size of footnotes text within the footnotes textbox";
                    FootnotesSlideText = "Example text to check the footnotes textbox\u200E" + "\n" +
                        "Another example text to check for the formatting in the footnotes textbox if there were more than one footnote\u200E (e.g., whether to include line breaks?)";
                    FootnotesShapeText = "Footnote example text";
                    break;
                // French branch, assigning the same properties with French text. Every multi-line
                // value has the same number of lines as its English counterpart, except the
                // chart-color note.
                case "fr":
                    CoverReminder = "Rappel en couverture";
                    PresentationTitle = "Titre de la présentation";
                    DefaultFormat = "Format par défaut";
                    TextLevels = "Niveaux de texte";
                    // Like the English version, five lines joined by four Environment.NewLine
                    // separators.
                    BulletRangeText = "Premier niveau de texte" + Environment.NewLine +
                    "Second niveau de texte" + Environment.NewLine +
                    "Troisième niveau de texte" + Environment.NewLine +
                    "Quatrième niveau de texte" + Environment.NewLine +
                    "Cinquième niveau de texte";
                    DefaultShapes = "Zone de texte, forme et trait par défaut";
                    LorviLinShapes = "Styles de formes";
                    // Uses the same quoting pattern as English, but the path is given tab first:
                    // (créée via l'onglet "Insertion" puis "Zone de texte").
                    DefaultTextBoxText = "Merci de vérifier le format de la zone de texte par défaut (créée via l'onglet " + "\"" + "Insertion" + "\"" + " puis " + "\"" + "Zone de texte" + "\"" + ")";
                    DefaultShapeText = "Merci de vérifier le format des formes par défaut (créée via l'onglet " + "\"" + "Insertion" + "\"" + " puis " + "\"" + "Formes" + "\"" + ")";
                    DefaultLineText = "Merci de vérifier le format du trait par défaut (créée via l'onglet " + "\"" + "Insertion" + "\"" + " puis " + "\"" + "Formes" + "\"" + ")";
                    TablesFormatting = "Mise en forme des tableaux LorviLin";
                    ColorTheme = "Palette de couleurs";
                    DefaultChartColors = "Couleurs des graphiques PPT par défaut (liés à la palette de couleur)";
                    Print = "Impression";
                    PrintText = "Veuillez imprimer cette page afin de vérifier le rendu";
                    SlideLayouts = "Dispositions du masque";
                    SectionWithLongName = "Section avec un nom très long pour vérifier que le format est correct";
                    SubSectionWithStandardName = "Sous-section avec un nom de taille standard";
                    SubSectionWithLongName = "Sous-section avec un nom très long pour vérifier que le format est correct";
                    SubSectionForComparison = "Une autre sous-section pour comparaison";
                    ThirdLevelSectionWithLongName = "Section de niveau 3 avec un nom très long pour vérifier que le format est correct";
                    Appendix = "Annexes";
                    FirstAppendix = "Première annexe";
                    Footnotes = "Notes de bas de page";
                    // A heading line plus one dash line, mirroring the English CommentsInfo.
                    CommentsInfo = "Des remarques ?" + Environment.NewLine +
                        "- Vous pouvez les lister ici";
                    CoverSlideCheckInfo = "Diapositive de titre" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Le format (taille du texte, position des zones de texte, alignement etc.)" + Environment.NewLine +
                        "- Le contenu rappelé sur chaque diapositive ";
                    InstructionsSlideText = "Chaque diapositive de ce document a été conçue afin de valider une partie du modèle qui sera intégré à LorviLin." + Environment.NewLine +
                        "Merci de lire les notes à gauche de chaque diapositive et d'écrire un commentaire dans la partie dédiée si des modifications sont nécessaires.";
                    DividerSlideCheckInfo = "Intercalaire de section" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Le format (taille du texte, position des zones de texte, alignement etc.)" + Environment.NewLine +
                        "- Le contenu présenté";
                    DefaultSlideFormatCheckInfo = "Format par défaut" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Le format et le contenu des en-têtes et pieds de page " + Environment.NewLine +
                        "- Les rappels de section et de sous-section (le contenu présenté, le format et la position)";
                    TextLevelsSlideCheckInfo = "Niveaux de texte" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- La police, couleur et taille du texte" + Environment.NewLine +
                        "- Les retraits et l'espacement vertical" + Environment.NewLine +
                        "- Les puces";
                    DefaultShapesSlideCheckInfo = "Zone de texte, forme et trait par défaut" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- La police, la couleur et la taille du texte" + Environment.NewLine +
                        "- Les retraits et l'espacement vertical" + Environment.NewLine +
                        "- Les puces" + Environment.NewLine +
                        "- L'épaisseur et la couleur du trait";
                    TablesFormattingSlideCheckInfo = "Tableaux" + Environment.NewLine +
                        "Merci de vérifier:" + Environment.NewLine +
                        "- La police, couleur et taille du texte" + Environment.NewLine +
                        "- L'indentation et l'espacement vertical" + Environment.NewLine +
                        "- Les puces" + Environment.NewLine +
                        "- L'épaisseur et la couleur des lignes";
                    LorviLinShapesSlideCheckInfo = "Styles de formes" + Environment.NewLine +
                        "Merci de vérifier:" + Environment.NewLine +
                        "- La police, couleur et taille du texte" + Environment.NewLine +
                        "- L'indentation et l'espacement vertical" + Environment.NewLine +
                        "- Les puces" + Environment.NewLine +
                        "- L'épaisseur et la couleur des lignes";
                    ColorThemeSlideCheckInfo = "Palette de couleurs" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Les codes RVB" + Environment.NewLine +
                        "- L'ordre des couleurs";
                    DefaultChartColorsSlideCheckInfo = "Couleurs des graphiques PPT par défaut :" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- La couleur des séries";
                    // Only the heading is followed by Environment.NewLine. The three sentences are
                    // joined with spaces into one second line, so this value has two lines, where
                    // the English version has four.
                    DefaultChartColorsSlideNoteInfo = "Note" + Environment.NewLine +
                        "Ce sont seulement les couleurs pour les graphiques créés depuis PowerPoint. " +
                        "Nous ne paramétrons pas le format des graphiques dans PowerPoint. Merci de ne vérifier que les couleurs. " +
                        "Les graphiques créés dans Excel et importés dans PowerPoint conserveront les styles vus dans le document de validation Excel.";
                    PrintSlideCheckInfo = "Test d'impression" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Les dimensions du modèle" + Environment.NewLine +
                        "- Les couleurs";
                    LayoutsSlideCheckInfo = "Dispositions du masque" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Format, taille et alignement des espaces réservés";
                    AppendixSlideCheckInfo = "Annexes" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Le format (taille du texte, position des zones de texte, alignement etc.)" + Environment.NewLine +
                        "- Le contenu présenté";
                    TocSlideCheckInfo = "Table des matières" + Environment.NewLine +
                        "Merci de vérifier :" + Environment.NewLine +
                        "- Le format (taille du texte, position des zones de texte, alignement etc.)" + Environment.NewLine +
                        "- Le contenu présenté";
                    // Uses "Veuillez vérifier :" as its prompt, while the other French notes use a
                    // "Merci de vérifier" prompt. It still has four lines, matching English.
                    FootnotesSlideCheckInfo = "Notes de bas de page" + Environment.NewLine +
                        "Veuillez vérifier :" + Environment.NewLine +
                        "- Le positionnement, la forme et la mise en forme de la zone de texte des notes de bas de page (retour à la ligne, couleur de fond, etc.)"  + Environment.NewLine +
                        "- La police, couleur et taille du texte des notes de bas de page à l'interieur de la zone de texte";
                    // Same structure as the English footnote text: two example footnotes joined by
                    // a bare "\n", each containing one U+200E mark.
                    FootnotesSlideText = "Exemple de texte pour vérifier la zone de texte de notes de bas de page\u200E" + "\n" +
                        "Un autre exemple pour vérifier l'impact d'une deuxième note de bas de page\u200E (exemple de question à se poser : faut-il inclure des retours à la ligne ?).";
                    FootnotesShapeText = "Exemple de texte de note de bas de page";
                    break;
                // Any other language, including null, throws an ArgumentException whose message
                // shows the value, or "null" when it is null. For example, "es" produces "Unknown
                // value: es" with ParamName set to language.
                default:
                    throw new ArgumentException($"Unknown value: {language ?? "null"}", nameof(language));
            }
        }
    }
}
