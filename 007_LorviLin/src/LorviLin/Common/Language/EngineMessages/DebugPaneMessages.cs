/*
 * Sets the debug pane's tools label for "fr" or "en"; any other code leaves the current label
 * unchanged.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class DebugPaneMessages
    {

        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "fr":
                    Messages.DebugPane.ToolsPaneName = "Outils";
                    break;
                case "en":
                    Messages.DebugPane.ToolsPaneName = "Tools";
                    break;
            }
        }
    }
}
