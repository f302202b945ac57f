/*
 * Walks from an element up through its UIElement ancestors in the visual tree, returning true only
 * when each has Visibility.Visible; the walk ends at a null or non-UIElement parent.
 */
namespace LorviLin.Common.Extensions
{
    using System.Windows;
    using System.Windows.Media;

    public static class UIElementExtensions
    {
        public static bool IsElementAndUpperHierarchyVisible(this UIElement element)
        {
            for (UIElement hierarchicalElement = element; hierarchicalElement != null; hierarchicalElement = VisualTreeHelper.GetParent(hierarchicalElement) as UIElement)
            {
                if (hierarchicalElement.Visibility != Visibility.Visible)
                {
                    return false;
                }
            }

            return true;
        }
    }
}
