/*
 * Provides titles and error texts for the Power BI linking features in English or French, through
 * static properties that start out null and are filled by SetTranslations. Because the state is
 * static, one call sets the language for every reader in the process, and a later call overwrites
 * all six values together. Reading a property before any successful call gives null.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class PowerBiLinkMessages
    {
        /// <summary>
        /// The private setters mean only SetTranslations can write these values.
        /// </summary>
        public static string ImportWindowTitle { get; private set; }
        public static string UpdatePaneTitle { get; private set; }
        public static string BinariesUpdateErrorTitle { get; private set; }
        public static string BinariesUpdateMultipleInstances { get; private set; }
        public static string MultipleChromiumVersionError { get; private set; }
        public static string EdgeNotInstalled { get; private set; }

        /// <summary>
        /// Matching is exact and case-sensitive. Each branch assigns all six properties before
        /// returning, so switching between "en" and "fr" leaves no text from the previous language
        /// behind.
        /// </summary>
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    ImportWindowTitle = "Insert a Power BI visual";
                    UpdatePaneTitle = "Update Links";
                    BinariesUpdateErrorTitle = "Power BI to PPT failed to load";
                    BinariesUpdateMultipleInstances =
                        "LorviLin can't install Power BI to PPT with multiple PowerPoint instances opened";
                    MultipleChromiumVersionError =
                        "Another program conflicts with LorviLin and prevents Power BI to PPT from operating. Please contact LorviLin Support.";
                    EdgeNotInstalled =
                        "Edge WebView2 Runtime is not installed on your computer. Contact your system administrator, or the LorviLin support with the button \"Report an issue to support\".";

                    return;
                case "fr":
                    ImportWindowTitle = "Insérer un visuel Power BI";
                    UpdatePaneTitle = "Mise à jour des liens";
                    BinariesUpdateErrorTitle = "Impossible de charger la fonctionnalité Power BI to PPT";
                    BinariesUpdateMultipleInstances =
                        "LorviLin ne peut pas installer Power BI to PPT avec plusieurs instances de PowerPoint ouvertes";
                    MultipleChromiumVersionError =
                        "Un autre programme empêche le bon fonctionnement de Power BI to PPT. Merci de contacter le support LorviLin.";
                    EdgeNotInstalled =
                        "Edge WebView2 Runtime n'est pas installé sur votre ordinateur. Contactez votre administrateur système, ou le support LorviLin via le bouton \"Signaler un problème au support\"";
                    return;
                default:
                    // Nothing is assigned on this path, so after a failed call the properties keep
                    // what a previous successful call set, or stay null if there was none. A null
                    // code also lands here, since no case matches null.
                    throw new ArgumentException(@"Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
