/*
 * Sets the tags window's title and its empty-list text for "en" or "fr". The title is "Tags" in
 * both languages, and any other code leaves both members as they were.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class TagsMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    Messages.TagsWindow.WindowTitle = "Tags";
                    Messages.TagsWindow.NoTags = "No tags";
                    break;
                case "fr":
                    Messages.TagsWindow.WindowTitle = "Tags";
                    Messages.TagsWindow.NoTags = "Aucun tag";
                    break;
            }
        }
    }
}
