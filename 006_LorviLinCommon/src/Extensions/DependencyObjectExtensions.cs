using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace LorviLin.Common.Extensions
{
    public static class DependencyObjectExtensions
    {
        /// <summary>
        /// The nearest element of type T up the visual tree (the element itself first when includeSelf), or null.
        /// </summary>
        public static T FindAncestor<T>(this DependencyObject element, bool includeSelf = false) where T : DependencyObject
        {
            var current = includeSelf ? element : Parent(element);
            while (current != null && !(current is T))
            {
                current = Parent(current);
            }
            return (T)current;
        }

        private static DependencyObject Parent(DependencyObject element)
        {
            return element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
        }

        /// <summary>
        /// Every descendant of type T in the visual tree, depth first.
        /// </summary>
        public static IEnumerable<T> FindVisualChildren<T>(this DependencyObject element) where T : DependencyObject
        {
            for (var i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                var child = VisualTreeHelper.GetChild(element, i);
                if (child is T match)
                {
                    yield return match;
                }
                foreach (var descendant in child.FindVisualChildren<T>())
                {
                    yield return descendant;
                }
            }
        }
    }
}
