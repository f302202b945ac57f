/*
 * Loads the sample document generator window's text into Messages.SampleDocument and its nested
 * Ppt and Xls groups, which hold presentation and workbook options. SetTranslations picks one
 * language block and assigns its thirteen entries. Shared labels such as file name, folder and the
 * generate button sit directly on SampleDocument.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class SampleDocumentWindowMessages
    {
        public static void SetTranslations(string language)
        {
            // Anything other than the literal "en" or "fr" falls through without assigning, so the
            // strings from the last successful call remain.
            switch (language)
            {
                case "en":
                    Messages.SampleDocument.WindowTitle = "Generate a sample document";
                    Messages.SampleDocument.FileName = "File name";
                    Messages.SampleDocument.SaveInFolder = "Folder";
                    Messages.SampleDocument.Ppt.TitleOnlyLayout = "Title only";
                    // The two layout tooltips name the slides each chosen layout applies to. The
                    // English text names Instructions and TextLevels literally, and the French
                    // renders them as Instructions and Niveaux de texte.
                    Messages.SampleDocument.Ppt.TitleOnlyLayoutTooltip = "This layout will be the one used for most of the slides.";
                    Messages.SampleDocument.Ppt.TitleAndContentLayout = "Title and content";
                    Messages.SampleDocument.Ppt.TitleAndContentLayoutTooltip = "This layout will be used for slides Instructions and TextLevels.";
                    Messages.SampleDocument.Ppt.GenerateChartsSlide = "Generate a slide with Default Charts (must open an excel workbook first).";
                    Messages.SampleDocument.Ppt.WaitWindowTitle = "Sample Document generation may take a few minutes";
                    Messages.SampleDocument.GenerateButton = "Generate";
                    // TemplateMissing is a composite format string whose {0} takes the template
                    // name. For example, formatting with "Default.xlsx" gives "Template
                    // (Default.xlsx) is missing...". A placeholder index higher than the supplied
                    // arguments makes string.Format throw FormatException, and dropping {0} hides
                    // the name.
                    Messages.SampleDocument.Xls.TemplateMissing = "Template ({0}) is missing. Make sure your Customization has the latest modifications from “Blank” branch";
                    Messages.SampleDocument.Xls.StyleSelected = "Style to apply";
                    Messages.SampleDocument.Xls.Language = "Language";
                    break;

                case "fr":
                    Messages.SampleDocument.WindowTitle = "Générer un document de référence";
                    Messages.SampleDocument.FileName = "Nom du fichier";
                    Messages.SampleDocument.SaveInFolder = "Emplacement";
                    Messages.SampleDocument.Ppt.TitleOnlyLayout = "Titre seul";
                    Messages.SampleDocument.Ppt.TitleOnlyLayoutTooltip = "Sélectionner la disposition de base qui sera utilisée pour les diapositives.";
                    Messages.SampleDocument.Ppt.TitleAndContentLayout = "Titre et contenu";
                    Messages.SampleDocument.Ppt.TitleAndContentLayoutTooltip = "Sélectionner la disposition qui sera utilisée pour les diapositives Instructions et Niveaux de texte.";
                    Messages.SampleDocument.Ppt.GenerateChartsSlide = "Générer la slide avec les Graphiques (veuillez ouvrir un excel au préalable).";
                    Messages.SampleDocument.Ppt.WaitWindowTitle = "La création du document de référence peut prendre quelques minutes";
                    Messages.SampleDocument.GenerateButton = "Générer";
                    Messages.SampleDocument.Xls.TemplateMissing = "Le modèle ({0}) est introuvable. Assurez-vous que votre Customization contiennent les dernières modifications de la branche «\u202FBlank\u202F».";
                    Messages.SampleDocument.Xls.StyleSelected = "Style à appliquer";
                    Messages.SampleDocument.Xls.Language = "Langue";
                    break;
            }
        }
    }
}
