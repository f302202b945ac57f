/*
 * Fills the static TextExportWindow texts on Messages with English or French wording: the title,
 * the header, the two export choices and the button. Both "en" and "fr" assign the same seven
 * members; any other code, null included, leaves them unchanged.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class TextExportMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    {
                        Messages.TextExportWindow.TextExportWindowTitle = "Text Export";
                        Messages.TextExportWindow.TextExportHeader = "How to export the selected cell?";
                        Messages.TextExportWindow.TextOptionTitle = "Text";
                        // Both option subtitles hold a {0} placeholder. If they are passed to
                        // string.Format the caller supplies one argument, and both translations
                        // keep the placeholder, so the same call works in either language.
                        Messages.TextExportWindow.TextOptionSubtitle = "Link the cell content directly with your text in {0}.";
                        Messages.TextExportWindow.ImageOptionTitle = "Image";
                        // The "\n" splits the image subtitle into two lines, the second being a
                        // parenthetical; the French text keeps the same single break.
                        Messages.TextExportWindow.ImageOptionSubtitle = "Include a screenshot of the selected cell in {0}.\n(similar to copying & pasting as an image)";
                        Messages.TextExportWindow.ExportButton = "Export";
                    }

                    break;
                case "fr":
                    {
                        Messages.TextExportWindow.TextExportWindowTitle = "Export de texte";
                        Messages.TextExportWindow.TextExportHeader = "Comment exporter la cellule sélectionnée ?";
                        Messages.TextExportWindow.TextOptionTitle = "Texte";
                        Messages.TextExportWindow.TextOptionSubtitle = "Lier le contenu de la cellule directement avec votre texte dans {0}.";
                        Messages.TextExportWindow.ImageOptionTitle = "Image";
                        Messages.TextExportWindow.ImageOptionSubtitle = "Inclure une impression écran de la cellule sélectionnée dans {0}\n(semblable à un copier/coller en tant qu'image)";
                        Messages.TextExportWindow.ExportButton = "Exporter";
                    }

                    break;
            }
        }
    }
}
