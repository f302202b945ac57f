/*
 * Sets the explorer pane title to its English or French text. Only the exact codes "en" and "fr"
 * assign it; any other code leaves the current title unchanged.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class ExplorerPaneMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    {
                        Messages.ExplorerPane.PaneTitle = "Explorer";
                    }

                    break;
                case "fr":
                    {
                        Messages.ExplorerPane.PaneTitle = "Explorateur";
                    }

                    break;
            }
        }
    }
}
