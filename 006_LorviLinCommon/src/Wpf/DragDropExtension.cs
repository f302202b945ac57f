/*
 * Adds an attached bool property that scrolls content while something is dragged near a
 * container's top or bottom edge. Setting it to true hooks PreviewDragOver on the element. Each
 * drag-over event then looks for the element's first descendant ScrollViewer and moves it 20 units
 * when the pointer is within 60 units of either edge.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Wpf
{
    /// <summary>
    /// This class handles the issue that is well described here.
    /// https://intellitect.com/blog/wpf-drag-and-drop-issues-in-a-scrollviewer/
    /// </summary>
    public static class DragDropExtension
    {
        public static readonly DependencyProperty ScrollOnDragDropProperty =
            DependencyProperty.RegisterAttached("ScrollOnDragDrop", typeof(bool), typeof(DragDropExtension),
                new PropertyMetadata(false, HandleScrollOnDragDropChanged));

        /// <summary>
        /// Distance from the top or bottom edge, in device-independent units, within which a drag
        /// starts scrolling.
        /// </summary>
        private const double VerticalPositionTolerance = 60d;
        private const double ScrollAmount = 20d;

        public static bool GetScrollOnDragDrop(DependencyObject element)
        {
            if (element == null)
            {
                throw new ArgumentNullException(nameof(element));
            }

            return (bool) element.GetValue(ScrollOnDragDropProperty);
        }

        public static void SetScrollOnDragDrop(DependencyObject element, bool value)
        {
            if (element == null)
            {
                throw new ArgumentNullException(nameof(element));
            }

            element.SetValue(ScrollOnDragDropProperty, value);
        }

        private static void HandleScrollOnDragDropChanged(DependencyObject sender,
            DependencyPropertyChangedEventArgs e)
        {
            if (sender is not FrameworkElement container)
            {
                Log.Error("Invalid type!");
                return;
            }

            // Always unhooking first means repeated true assignments never attach the handler
            // twice, and false just leaves it detached.
            Unsubscribe(container);
            if (true.Equals(e.NewValue))
            {
                Subscribe(container);
            }
        }

        private static void Subscribe(UIElement container)
        {
            container.PreviewDragOver += OnContainerPreviewDragOver;
        }

        private static void OnContainerPreviewDragOver(object sender, DragEventArgs e)
        {
            if (sender is not FrameworkElement container)
            {
                return;
            }

            var verticalPos = e.GetPosition(container).Y;
            ScrollIfNeeded(verticalPos, container);
        }

        /// <summary>
        /// With an ActualHeight of 400, a pointer at y below 60 scrolls up, above 340 scrolls down,
        /// and anywhere between does nothing; if no ScrollViewer is found, nothing scrolls.
        /// </summary>
        private static void ScrollIfNeeded(double verticalPos, FrameworkElement container)
        {
            if (container.FindFirstMatchingDescendent<ScrollViewer>() is not { } scrollViewer)
            {
                return;
            }
            
            var needToScrollUp = verticalPos < VerticalPositionTolerance;
            var needToScrollDown = verticalPos > container.ActualHeight - VerticalPositionTolerance;
            // The up check runs first, so in a container shorter than 120 where both zones
            // overlap, the up scroll wins.
            if (needToScrollUp)
            {
                ScrollUp(scrollViewer);
                return;
            }
            
            if (needToScrollDown)
            {
                ScrollDown(scrollViewer);
            }
        }

        /// <summary>
        /// Each drag-over event moves the offset by ScrollAmount, so the scroll speed follows how
        /// often the event fires.
        /// </summary>
        private static void ScrollDown(ScrollViewer scrollViewer)
        {
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset + ScrollAmount);
        }

        private static void ScrollUp(ScrollViewer scrollViewer)
        {
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - ScrollAmount);
        }

        private static void Unsubscribe(UIElement container)
        {
            container.PreviewDragOver -= OnContainerPreviewDragOver;
        }
    }
}
