/*
 * Supplies every caption, placeholder and reviewer checklist for a sample presentation used to
 * check a template, in English or French, as get-only properties set once by the constructor. Each
 * case of the switch assigns every property, so an instance built with "en" or "fr" has no null
 * text, and any other code, null included, throws ArgumentException. Most multi-line values are
 * built by joining lines with Environment.NewLine, so the line break follows the running platform;
 * FootnotesSlideText joins its two lines with a bare "\n" instead. The *CheckInfo texts share a
 * layout: a heading line, a please-check prompt, then one dash-led item per line.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class SampleDocumentMessages
    {
        /// <summary>
        /// Get-only auto-properties: the constructor is the only place they can be assigned, so an
        /// instance's texts never change once it is built.
        /// </summary>
        public string CoverReminder { get; }
        public string PresentationTitle { get; }
        public string DefaultFormat { get; }
        public string TextLevels { get; }
        public string BulletRangeText { get; }
        public string DefaultShapes { get; }
        public string LorviLinShapes { get; }
        public string DefaultTextBoxText { get; }
        public string DefaultShapeText { get; }
        public string DefaultLineText { get; }
        public string TablesFormatting { get; }
        public string ColorTheme { get; }
        public string DefaultChartColors { get; }
        public string Print { get; }
        public string PrintText { get; }
        public string SlideLayouts { get; }
        public string SectionWithLongName { get; }
        public string SubSectionWithStandardName { get; }
        public string SubSectionWithLongName { get; }
        public string SubSectionForComparison { get; }
        public string ThirdLevelSectionWithLongName { get; }
        public string Appendix { get; }
        public string FirstAppendix { get; }
        /// <summary>
        /// Most properties from here on hold multi-line help texts; Footnotes and
        /// FootnotesShapeText are single-line.
        /// </summary>
        public string CommentsInfo { get; }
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
        public string DefaultChartColorsSlideNoteInfo { get; }
        public string PrintSlideCheckInfo { get; }
        public string LayoutsSlideCheckInfo { get; }
        public string AppendixSlideCheckInfo { get; }
        public string TocSlideCheckInfo { get; }
        public string Footnotes { get; }
        public string FootnotesSlideCheckInfo { get; }
        public string FootnotesSlideText { get; }
        public string FootnotesShapeText { get; }

        /// <summary>
        /// The language must be exactly "en" or "fr" (ordinal, case-sensitive). Both branches
        /// assign all 43 properties. A property added to the class needs a value in each branch, or
        /// it is null for that language.
        /// </summary>
        public SampleDocumentMessages(string language)
        {
            switch (language)
            {
                case "en":
                    CoverReminder = "Cover reminder";
                    PresentationTitle = "Presentation Title";
                    DefaultFormat = "Default Format";
                    TextLevels = "Text levels";
                    // Five level names joined by four Environment.NewLine separators, so the value
                    // splits into exactly five lines, first to fifth level in order; on Windows
                    // each separator is the two characters \r\n.
                    BulletRangeText = "First text level" + Environment.NewLine +
                                      "Second text level" + Environment.NewLine +
                                      "Third text level" + Environment.NewLine +
                                      "Fourth text level" + Environment.NewLine +
                                      "Fifth text level";
                    DefaultShapes = "Default textbox, shape and line";
                    LorviLinShapes = "Shape styles";
                    // The escaped quotes put literal double quotes around the ribbon tab and
                    // command names inside the text.
                    DefaultTextBoxText = "Please check default text box format (created from \"Textbox\" in \"Insert\" tab)";
                    DefaultShapeText = "Please check default shape format (created from \"Shapes\" in \"Insert\" tab)";
                    DefaultLineText = "Please check default line format (created from \"Shapes\" in \"Insert\" tab)";
                    TablesFormatting = "LorviLin tables formatting";
                    ColorTheme = "Color theme";
                    // Caption for the chart colors slide; its checklist in
                    // DefaultChartColorsSlideCheckInfo has a single item.
                    DefaultChartColors = "Default PPT chart colors(linked to color theme)";
                    Print = "Print";
                    PrintText = "Please print this page";
                    SlideLayouts = "Slide Layouts";
                    // Long and standard-length section names sit side by side; the long ones state
                    // in their own text that they are there to check formatting.
                    SectionWithLongName = "Section with a very long name to check if formatting is correct";
                    SubSectionWithStandardName = "Subsection with a standard-length name";
                    SubSectionWithLongName = "Subsection with a very long name to check if formatting is correct";
                    SubSectionForComparison = "Another subsection for comparison";
                    ThirdLevelSectionWithLongName = "Third level section with a very long name to check if formatting is correct";
                    Appendix = "Appendix";
                    FirstAppendix = "First appendix";
                    // Footnotes is assigned here with the other captions, though its property is
                    // declared further down among the footnote help texts.
                    Footnotes = "Footnotes";
                    // Help text in shapes
                    CommentsInfo = "Any comments?" + Environment.NewLine + "- Insert your comments here";
                    // Heading, "Please check:", then one dash-led item per line: here two items
                    // make four lines joined by three Environment.NewLine separators. The other
                    // *CheckInfo texts follow the same layout.
                    CoverSlideCheckInfo = "Cover Slide" + Environment.NewLine + "Please check:" + Environment.NewLine +
                                          "- Cover format (text site, text boxes position, alignment etc.)," +
                                          Environment.NewLine + "- Content repeated on each slide.";
                    // Two sentences, each on its own line, joined by a single Environment.NewLine.
                    InstructionsSlideText =
                        "Each slide of this document has been designed to validate a part of the template that will be integrated in LorviLin." +
                        Environment.NewLine +
                        "Please read the side notes of each slide, review and share feedback in the comment area.";
                    DividerSlideCheckInfo = "Section divider" + Environment.NewLine + "Please check:" +
                                            Environment.NewLine + "- Slide format (text size, text boxes position, alignment etc.)," +
                                            Environment.NewLine + "- Content presented.";
                    // Two check items, so four lines: heading, prompt, the headers and footers
                    // item, and the reminders item.
                    DefaultSlideFormatCheckInfo = "Default slide format" + Environment.NewLine + "Please check:" +
                                                  Environment.NewLine + "- Headers and footers format and content," +
                                                  Environment.NewLine +
                                                  "- Section and subsection reminders (content presented, format + position).";
                    // Three items, so five lines in all.
                    TextLevelsSlideCheckInfo = "Text levels" + Environment.NewLine + "Please check:" +
                                               Environment.NewLine + "- Font family, size and color," + Environment.NewLine +
                                               "- Indentation and vertical spacing," + Environment.NewLine + "- Bullet points.";
                    // Heading, prompt and four items give six lines.
                    // TablesFormattingSlideCheckInfo and LorviLinShapesSlideCheckInfo below repeat
                    // the same four items under other headings, so a wording change to one list
                    // must be copied to the other two to keep them matching.
                    DefaultShapesSlideCheckInfo =
                        "Default, textbox, shape and line" + Environment.NewLine + "Please check:" +
                        Environment.NewLine + "- Font family, size and color," + Environment.NewLine +
                        "- Indentation and vertical spacing," + Environment.NewLine + "- Bullet points," +
                        Environment.NewLine + "- Line weight and color.";
                    TablesFormattingSlideCheckInfo =
                        "Tables" + Environment.NewLine + "Please check:" + Environment.NewLine + "- Font family, size and color," +
                        Environment.NewLine + "- Indentation and vertical spacing," + Environment.NewLine + "- Bullet points," +
                        Environment.NewLine + "- Line weight and color.";
                    LorviLinShapesSlideCheckInfo =
                        "Shape styles" + Environment.NewLine + "Please check:" + Environment.NewLine +
                        "- Font family, size and color," + Environment.NewLine + "- Indentation and vertical spacing," + Environment.NewLine +
                        "- Bullet points," + Environment.NewLine + "- Line weight and color.";
                    // Two items, color code and color order, giving four lines.
                    ColorThemeSlideCheckInfo = "Color theme" + Environment.NewLine + "Please check:" +
                                               Environment.NewLine + "- Color code," + Environment.NewLine + "- Color order.";
                    // Only one item, so three lines: heading, prompt and chart colors.
                    DefaultChartColorsSlideCheckInfo =
                        "Default PPT chart colors" + Environment.NewLine + "Please check:" + Environment.NewLine + "- Chart colors";
                    // Traced through the concatenation, this gives four lines: "Note", the
                    // sentence about PowerPoint charts, then the next two sentences on one line
                    // because no Environment.NewLine sits between them, and finally the Excel
                    // sentence. The French text below is laid out differently.
                    DefaultChartColorsSlideNoteInfo =
                        "Note" + Environment.NewLine + "These are only the styles for charts produced within PowerPoint." +
                        Environment.NewLine + "We don’t set charts format in PowerPoint." +
                        "Please check colors only. " + Environment.NewLine +
                        "Charts produced in Excel and imported into PowerPoint will retain the style seen in the Excel validation document.";
                    // Two items, slide size and colors, giving four lines.
                    PrintSlideCheckInfo = "Printing test" + Environment.NewLine + "Please check:" + Environment.NewLine +
                                          "- Slide size," + Environment.NewLine + "- Colors.";
                    // One item, so three lines.
                    LayoutsSlideCheckInfo = "Slide layout" + Environment.NewLine + "Please check:" +
                                            Environment.NewLine + "- Placeholders format, size and alignment";
                    // Appendix and table of contents checks carry nearly the same two items as the
                    // divider check; mainly the heading differs.
                    AppendixSlideCheckInfo = "Appendix" +
                                             Environment.NewLine + "Please check:" +
                                             Environment.NewLine + "- Slide format (text size, textboxes position, alignment etc.)," +
                                             Environment.NewLine + "- Content presented.";
                    TocSlideCheckInfo = "Table of contents" + Environment.NewLine + "Please check:" +
                                        Environment.NewLine + "- Slide format (text size, textboxes position, alignment etc.)," +
                                        Environment.NewLine + "- Content presented.";
                    // The items cover the footnotes textbox as a whole, then the text inside it;
                    // four lines in all.
                    FootnotesSlideCheckInfo = "Footnotes" + Environment.NewLine + "Please check:" + Environment.NewLine +
                                              "- Positioning, shape and format of footnotes textbox (e.g., line break, background colour)" +
                                              Environment.NewLine +
                                              "- Font, colour and size of footnotes text within the footnotes textbox";
                    FootnotesSlideText = "Example text to check the footnotes textbox\u200E" + "\n" +
                                         "Another example text to check for the formatting in the footnotes textbox if there were more than one footnote\u200E (e.g., whether to include line breaks?)";
                    // Single-line sample text, unlike FootnotesSlideText above.
                    FootnotesShapeText = "Footnote example text";
                    break;
                // The French branch assigns the same 43 properties in the same order as the
                // English one. Any property skipped here would stay null for French instances.
                case "fr":
                    CoverReminder = "Rappel en couverture";
                    PresentationTitle = "Titre de la présentation";
                    DefaultFormat = "Format par défaut";
                    TextLevels = "Niveaux de texte";
                    // Same five-line layout as the English level list, with four separators.
                    BulletRangeText = "Premier niveau de texte" + Environment.NewLine +
                                      "Second niveau de texte" + Environment.NewLine +
                                      "Troisième niveau de texte" + Environment.NewLine +
                                      "Quatrième niveau de texte" + Environment.NewLine +
                                      "Cinquième niveau de texte";
                    DefaultShapes = "Zone de texte, forme et trait par défaut";
                    LorviLinShapes = "Styles de formes";
                    // The French ribbon names are quoted with escaped double quotes, as in
                    // English.
                    DefaultTextBoxText = "Merci de vérifier le format de la zone de texte par défaut (créée via l'onglet \"Insertion\" puis \"Zone de texte\")";
                    DefaultShapeText = "Merci de vérifier le format des formes par défaut (créée via l'onglet \"Insertion\" puis \"Formes\")";
                    DefaultLineText = "Merci de vérifier le format du trait par défaut (créée via l'onglet \"Insertion\" puis \"Formes\")";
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
                    ThirdLevelSectionWithLongName =
                        "Section de niveau 3 avec un nom très long pour vérifier que le format est correct";
                    Appendix = "Annexes";
                    FirstAppendix = "Première annexe";
                    Footnotes = "Notes de bas de page";
                    // Help text in shapes
                    CommentsInfo = "Des remarques ?" + Environment.NewLine + "- Vous pouvez les lister ici";
                    // Four lines, as in English: heading, prompt, format item and repeated-content
                    // item.
                    CoverSlideCheckInfo = "Diapositive de titre" + Environment.NewLine + "Merci de vérifier :" +
                                          Environment.NewLine +
                                          "- Le format (taille du texte, position des zones de texte, alignement etc.)" +
                                          Environment.NewLine + "- Le contenu rappelé sur chaque diapositive ";
                    InstructionsSlideText =
                        "Chaque diapositive de ce document a été conçue afin de valider une partie du modèle qui sera intégré à LorviLin." +
                        Environment.NewLine +
                        "Merci de lire les notes à gauche de chaque diapositive et d'écrire un commentaire dans la partie dédiée si des modifications sont nécessaires.";
                    DividerSlideCheckInfo = "Intercalaire de section" + Environment.NewLine + "Merci de vérifier :" +
                                            Environment.NewLine +
                                            "- Le format (taille du texte, position des zones de texte, alignement etc.)" +
                                            Environment.NewLine + "- Le contenu présenté";
                    DefaultSlideFormatCheckInfo = "Format par défaut" + Environment.NewLine + "Merci de vérifier :" +
                                                  Environment.NewLine +
                                                  "- Le format et le contenu des en-têtes et pieds de page " +
                                                  Environment.NewLine +
                                                  "- Les rappels de section et de sous-section (le contenu présenté, le format et la position)";
                    // Three items, as in the English list, so five lines in all.
                    TextLevelsSlideCheckInfo = "Niveaux de texte" + Environment.NewLine + "Merci de vérifier :" +
                                               Environment.NewLine + "- La police, couleur et taille du texte" +
                                               Environment.NewLine +
                                               "- Les retraits et l'espacement vertical" + Environment.NewLine +
                                               "- Les puces";
                    DefaultShapesSlideCheckInfo =
                        "Zone de texte, forme et trait par défaut" + Environment.NewLine + "Merci de vérifier :" +
                        Environment.NewLine + "- La police, la couleur et la taille du texte" + Environment.NewLine +
                        "- Les retraits et l'espacement vertical" + Environment.NewLine + "- Les puces" +
                        Environment.NewLine + "- L'épaisseur et la couleur du trait";
                    // Tables and shape styles share the same four items here, while the default
                    // shapes list above words them slightly differently.
                    TablesFormattingSlideCheckInfo =
                        "Tableaux" + Environment.NewLine +
                        "Merci de vérifier:" + Environment.NewLine + "- La police, couleur et taille du texte" +
                        Environment.NewLine + "- L'indentation et l'espacement vertical" + Environment.NewLine + "- Les puces" +
                        Environment.NewLine + "- L'épaisseur et la couleur des lignes";
                    LorviLinShapesSlideCheckInfo =
                        "Styles de formes" + Environment.NewLine +
                        "Merci de vérifier:" + Environment.NewLine + "- La police, couleur et taille du texte" + Environment.NewLine +
                        "- L'indentation et l'espacement vertical" + Environment.NewLine + "- Les puces" +
                        Environment.NewLine + "- L'épaisseur et la couleur des lignes";
                    ColorThemeSlideCheckInfo = "Palette de couleurs" + Environment.NewLine + "Merci de vérifier :" +
                                               Environment.NewLine + "- Les codes RVB" + Environment.NewLine +
                                               "- L'ordre des couleurs";
                    DefaultChartColorsSlideCheckInfo = "Couleurs des graphiques PPT par défaut :" + Environment.NewLine +
                                                       "Merci de vérifier :" + Environment.NewLine +
                                                       "- La couleur des séries";
                    // Unlike the English note, only the first break is an Environment.NewLine and
                    // the other sentences are joined with spaces, so this value has two lines:
                    // "Note" and one long paragraph.
                    DefaultChartColorsSlideNoteInfo =
                        "Note" + Environment.NewLine +
                        "Ce sont seulement les couleurs pour les graphiques créés depuis PowerPoint." +
                        " " + "Nous ne paramétrons pas le format des graphiques dans PowerPoint. " +
                        "Merci de ne vérifier que les couleurs. " +
                        "Les graphiques créés dans Excel et importés dans PowerPoint conserveront les styles vus dans le document de validation Excel.";
                    PrintSlideCheckInfo = "Test d'impression" + Environment.NewLine + "Merci de vérifier :" +
                                          Environment.NewLine + "- Les dimensions du modèle" +
                                          Environment.NewLine + "- Les couleurs";
                    LayoutsSlideCheckInfo = "Dispositions du masque" + Environment.NewLine + "Merci de vérifier :" +
                                            Environment.NewLine + "- Format, taille et alignement des espaces réservés";
                    // Same layout and items as the French divider check above: heading, prompt,
                    // format item and content item.
                    AppendixSlideCheckInfo = "Annexes" + Environment.NewLine +
                                             "Merci de vérifier :" +
                                             Environment.NewLine +
                                             "- Le format (taille du texte, position des zones de texte, alignement etc.)" +
                                             Environment.NewLine + "- Le contenu présenté";
                    TocSlideCheckInfo = "Table des matières" + Environment.NewLine + "Merci de vérifier :" +
                                        Environment.NewLine +
                                        "- Le format (taille du texte, position des zones de texte, alignement etc.)" +
                                        Environment.NewLine +
                                        "- Le contenu présenté";
                    FootnotesSlideCheckInfo = "Notes de bas de page" + Environment.NewLine + "Veuillez vérifier :" +
                                              Environment.NewLine +
                                              "- Le positionnement, la forme et la mise en forme de la zone de texte des notes de bas de page (retour à la ligne, couleur de fond, etc.)" +
                                              Environment.NewLine +
                                              "- La police, couleur et taille du texte des notes de bas de page à l'interieur de la zone de texte";
                    FootnotesSlideText = "Exemple de texte pour vérifier la zone de texte de notes de bas de page\u200E" +
                                         "\n" +
                                         "Un autre exemple pour vérifier l'impact d'une deuxième note de bas de page\u200E (exemple de question à se poser : faut-il inclure des retours à la ligne ?).";
                    FootnotesShapeText = "Exemple de texte de note de bas de page";
                    break;
                default:
                    // Null reaches this branch as well, because no case matches a null string; the
                    // message prints "null" in its place.
                    throw new ArgumentException(@"Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
