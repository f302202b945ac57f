using LorviLin.Common.Language;

namespace LorviLin.Resources
{
    /// <summary>
    /// Texts that XAML reads with x:Static, in the add-in's language.
    /// </summary>
    public static class Res
    {
        public static string item_properties_select_item_msg =>
            LangManager.IsInFrench ? "Sélectionnez un élément pour voir ses propriétés." : "Select an item to see its properties.";

        public static string item_properties_numbered_section =>
            LangManager.IsInFrench ? "Section numérotée" : "Numbered section";

        public static string item_properties_appendix_section =>
            LangManager.IsInFrench ? "Section en annexe" : "Appendix section";
    }
}
