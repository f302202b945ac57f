using System;
using System.Windows;
using System.Windows.Media;

namespace LorviLin.Common.Extensions
{
    public static class VisualTreeExtensions
    {
        /// <summary>
        /// The first descendant of type T (matching the predicate when one is given), breadth first; null when none.
        /// </summary>
        public static T FindFirstMatchingDescendent<T>(this DependencyObject element, Func<T, bool> predicate = null) where T : DependencyObject
        {
            var queue = new System.Collections.Generic.Queue<DependencyObject>();
            queue.Enqueue(element);
            while (queue.Count > 0)
            {
                var current = queue.Dequeue();
                for (var i = 0; i < VisualTreeHelper.GetChildrenCount(current); i++)
                {
                    var child = VisualTreeHelper.GetChild(current, i);
                    if (child is T match && (predicate == null || predicate(match)))
                    {
                        return match;
                    }
                    queue.Enqueue(child);
                }
            }
            return null;
        }
    }
}
