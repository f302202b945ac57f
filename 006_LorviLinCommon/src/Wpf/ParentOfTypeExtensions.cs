/*
 * Walks up from an element, first through the visual tree and then through logical parents, and
 * returns the nearest ancestor of the requested type, or null if there is none. The element itself
 * is never returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace LorviLin.Common.Wpf;

public static class ParentOfTypeExtensions
{
    public static T GetParent<T>(this DependencyObject element) where T : FrameworkElement
    {
        return element == null ? null : element.GetParents().OfType<T>().FirstOrDefault();
    }

    private static IEnumerable<DependencyObject> GetParents(this DependencyObject element)
    {
        while (true)
        {
            element = element.GetParent();
            if (element == null)
            {
                break;
            }
            yield return element;
        }
    }

    private static DependencyObject GetParent(this DependencyObject element)
    {
        // VisualTreeHelper.GetParent throws InvalidOperationException for objects that are not
        // Visual or Visual3D, such as FrameworkContentElement; that case falls through to the
        // logical parent.
        try
        {
            if (VisualTreeHelper.GetParent(element) is { } temporaryParent)
            {
                return temporaryParent;
            }
        }
        catch (InvalidOperationException)
        {
            // ignored
        }

        // Any other element type throws, so the walk ends in an exception rather than in null.
        return element switch
        {
            FrameworkContentElement content => content.Parent,
            FrameworkElement { Parent: var parent } => parent,
            _ => throw new System.Exception()
        };
    }
}
