/*
 * Sets the shared Messages.DebugPane tools pane name for "en" or "fr"; any other code, null
 * included, leaves it unchanged.
 */
namespace LorviLin.Common.Language.EngineMessages
{
	public static class DebugPaneMessages
	{
		public static void SetTranslations(string language)
		{
			switch (language)
			{
				case "en":
					Messages.DebugPane.ToolsPaneName = "Tools";
					break;
				case "fr":
					Messages.DebugPane.ToolsPaneName = "Outils";
					break;
			}
		}
	}
}
