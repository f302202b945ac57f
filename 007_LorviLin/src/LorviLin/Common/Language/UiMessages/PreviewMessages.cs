/*
 * Supplies the labels for the preview-mode toggle and its explanation, in English or French. The
 * constructor picks the language once, and the get-only properties keep it fixed. Any other code
 * throws.
 */
using System;
namespace LorviLin.Common.Language.UiMessages
{
    public class PreviewMessages
    {
        public string PreviewToggleLabel { get; }
        public string ToolTipPreviewMode { get; }
        public string EnablePreviewModeExplanation { get; }
        public string PreviewModeTitle { get; }
        /// <summary>
        /// Tells the user to restart the host applications for the toggle to take effect. The text
        /// names Excel, PowerPoint and Word.
        /// </summary>
        public string WarningWhenEnabled { get; }
        public string PreviewModeHeader { get; }
        public PreviewMessages(string language)
        {
            switch (language)
            {
                case "en":
                    // The assignments need not follow declaration order: PreviewModeHeader is set
                    // after WarningWhenEnabled's neighbours. Each case still sets all six
                    // properties.
                    PreviewToggleLabel = "Activate Preview Mode";
                    ToolTipPreviewMode = "Access new features before official release.";
                    EnablePreviewModeExplanation = "Get early access to upcoming features in PowerPoint, Excel and Word.";
                    PreviewModeTitle = "LorviLin Preview Mode";
                    PreviewModeHeader = "We are always developing new features. Try them out and help us create a better product.";
                    WarningWhenEnabled = "Please restart Excel, PowerPoint and Word to apply the changes.";
                    break;
                case "fr":
                    PreviewToggleLabel = "Activer le mode avant-première";
                    ToolTipPreviewMode = "Accédez aux nouvelles fonctionnalités avant leur sortie officielle.";
                    EnablePreviewModeExplanation = "Accédez en avant-première à de nouvelles fonctionnalités LorviLin pour PowerPoint, Excel et Word.";
                    PreviewModeTitle = "Mode avant-première LorviLin";
                    PreviewModeHeader = "Nous développons en permanence de nouvelles fonctionnalités. Essayez-les et aidez-nous à créer un meilleur produit.";
                    WarningWhenEnabled = "Veuillez redémarrer Excel, PowerPoint et Word afin d'appliquer les changements.";
                    break;
                default:
                    // A null code also reaches this branch, and the message reads "Unknown value:
                    // null".
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
