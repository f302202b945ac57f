/*
 * Adds attached properties that change how WPF selectors such as ListBox scroll: the mouse wheel
 * moves a set number of lines, a left click moves one line, and loading can start several lines
 * down. Each public property's change callback only hooks the selector's Loaded event. For the
 * wheel and click features, the Loaded handler finds the first ScrollViewer in the visual tree,
 * caches it in a private attached property and subscribes to the mouse event. The mouse handlers
 * read that cached ScrollViewer, so they do nothing until Loaded has run.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace LorviLin.Common.Wpf
{
    public static class SelectorHelper
    {
        #region ItemsToScroll

        /// <summary>
        /// The default is 3, and the coerce callback turns zero or negative values into 1, so each
        /// wheel step moves at least one line.
        /// </summary>
        public static readonly DependencyProperty ItemsToScrollProperty =
            DependencyProperty.RegisterAttached("ItemsToScroll", typeof(int), typeof(SelectorHelper),
                new UIPropertyMetadata(3, OnItemsToScrollPropertyChangedCallback, (o, value) => (int)value <= 0 ? (object)1 : value));

        /// <summary>Gets the number of items to scroll.</summary>
        [AttachedPropertyBrowsableForType(typeof(ListBox))]
        public static int GetItemsToScroll(Selector source)
        {
            return (int)source.GetValue(ItemsToScrollProperty);
        }

        /// <summary>Sets the number of items to scroll.</summary>
        public static void SetItemsToScroll(Selector source, int value)
        {
            source.SetValue(ItemsToScrollProperty, value);
        }

        private static void OnItemsToScrollPropertyChangedCallback(DependencyObject dependencyObject,
            DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue == e.OldValue || e.NewValue == null)
            {
                return;
            }

            var selector = (Selector)dependencyObject;
            // Removing the handler before adding it keeps a single Loaded subscription however
            // many times the value changes.
            selector.Loaded -= AddMouseWheelHandlers;
            selector.Loaded += AddMouseWheelHandlers;
        }

        private static void AddMouseWheelHandlers(object sender, RoutedEventArgs routedEventArgs)
        {
            var selector = (Selector)sender;
            // The ScrollViewer is looked up once here and cached, so the wheel handler can read it
            // without walking the visual tree.
            SetScrollViewer(selector, GetDescendantByType(selector, typeof(ScrollViewer)) as ScrollViewer);
            selector.PreviewMouseWheel -= OnSelectorPreviewMouseWheel;
            selector.PreviewMouseWheel += OnSelectorPreviewMouseWheel;
        }

        private static void OnSelectorPreviewMouseWheel(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            if (e.Delta == 0)
            {
                return;
            }

            var selector = (Selector)sender;
            var scrollViewer = GetScrollViewer(selector);
            // With no ScrollViewer the event is left unhandled, so the default wheel behaviour
            // still applies.
            if (scrollViewer == null)
            {
                return;
            }

            // For example, a Delta of -120 with ItemsToScroll 3 gives -3, which ScrollLines turns
            // into three LineDown calls.
            var itemsToScroll = System.Math.Sign(e.Delta) * GetItemsToScroll(selector);
            ScrollLines(scrollViewer, itemsToScroll);
            // Marking the event handled stops the ScrollViewer from also applying its own wheel
            // scroll on top of these lines.
            e.Handled = true;
        }

        private static void ScrollLines(ScrollViewer scrollViewer, int itemsToScroll)
        {
            for (var i = 0; i < System.Math.Abs(itemsToScroll); i++)
            {
                // A negative count, from the wheel turned toward the user, scrolls down, and a
                // positive count scrolls up.
                if (itemsToScroll < 0)
                {
                    scrollViewer.LineDown();
                }
                else
                {
                    scrollViewer.LineUp();
                }
            }
        }

        #endregion

        #region ClickToAdvance

        public static readonly DependencyProperty ClickToAdvanceProperty =
            DependencyProperty.RegisterAttached("ClickToAdvance", typeof(bool), typeof(SelectorHelper),
                new UIPropertyMetadata(false, OnClickToAdvancePropertyChangedCallback));

        /// <summary>Gets whether the selector will scroll when clicked.</summary>
        [AttachedPropertyBrowsableForType(typeof(ListBox))]
        public static bool GetClickToAdvance(Selector source)
        {
            return (bool)source.GetValue(ClickToAdvanceProperty);
        }

        /// <summary>Sets whether the selector will scroll when clicked.</summary>
        public static void SetClickToAdvance(Selector source, bool value)
        {
            source.SetValue(ClickToAdvanceProperty, value);
        }

        private static void OnClickToAdvancePropertyChangedCallback(DependencyObject dependencyObject,
            DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue == e.OldValue || e.NewValue == null)
            {
                return;
            }

            var selector = (Selector)dependencyObject;
            selector.Loaded -= AddClickHandlers;
            selector.Loaded += AddClickHandlers;
        }

        private static void AddClickHandlers(object sender, RoutedEventArgs e)
        {
            var selector = (Selector)sender;
            var scrollViewer = GetDescendantByType(selector, typeof(ScrollViewer)) as ScrollViewer;
            SetScrollViewer(selector, scrollViewer);
            selector.MouseLeftButtonUp -= OnSelectorClicked;
            selector.MouseLeftButtonUp += OnSelectorClicked;
        }

        private static void OnSelectorClicked(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            var selector = (Selector)sender;
            // The handler stays attached after the property is set back to false, so the flag is
            // checked again on each click.
            if (!GetClickToAdvance(selector))
            {
                return;
            }

            var scrollViewer = GetScrollViewer(selector);
            // Each click moves one line, and nothing happens if no ScrollViewer was found at
            // Loaded.
            scrollViewer?.LineDown();
        }

        #endregion

        /// <summary>
        /// A private per-selector cache of the ScrollViewer found at Loaded, shared by the wheel
        /// handler and the click handler.
        /// </summary>
        private static readonly DependencyProperty ScrollViewerProperty =
            DependencyProperty.RegisterAttached("ScrollViewer", typeof(ScrollViewer), typeof(SelectorHelper),
                new UIPropertyMetadata());

        private static ScrollViewer GetScrollViewer(DependencyObject source)
        {
            return (ScrollViewer)source.GetValue(ScrollViewerProperty);
        }

        private static void SetScrollViewer(DependencyObject source, ScrollViewer value)
        {
            source.SetValue(ScrollViewerProperty, value);
        }

        #region StartAtItem

        /// <summary>
        /// The default is 1, the first item, which needs no scrolling.
        /// </summary>
        public static readonly DependencyProperty StartAtItemProperty =
            DependencyProperty.RegisterAttached("StartAtItem", typeof(int), typeof(SelectorHelper),
                new UIPropertyMetadata(1, OnStartAtItemPropertyChangedCallback));

        /// <summary>Gets the item the selector is scrolled to when loaded.</summary>
        [AttachedPropertyBrowsableForType(typeof(ListBox))]
        public static int GetStartAtItem(Selector source)
        {
            return (int)source.GetValue(StartAtItemProperty);
        }

        /// <summary>Sets the item the selector is scrolled to when loaded.</summary>
        public static void SetStartAtItem(Selector source, int value)
        {
            source.SetValue(StartAtItemProperty, value);
        }

        private static void OnStartAtItemPropertyChangedCallback(DependencyObject dependencyObject,
            DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue == e.OldValue || e.NewValue == null)
            {
                return;
            }

            var selector = (Selector)dependencyObject;
            selector.Loaded -= SetScrollToLine;
            selector.Loaded += SetScrollToLine;
        }

        private static void SetScrollToLine(object sender, RoutedEventArgs e)
        {
            var selector = (Selector)sender;
            var scrollViewer = GetDescendantByType(selector, typeof(ScrollViewer)) as ScrollViewer;
            var lineToStart = GetStartAtItem(selector);
            // Items are counted from 1, so a StartAtItem of 4 makes three LineDown calls, and
            // values of 1 or less scroll nothing.
            for (var i = 1; i < lineToStart; i++)
            {
                scrollViewer?.LineDown();
            }
        }

        #endregion

        /// <summary>
        /// Searches the visual tree depth first and returns the first element whose runtime type
        /// equals type exactly, so subclasses do not match. It returns null when no element
        /// matches.
        /// </summary>
        private static Visual GetDescendantByType(Visual visual, System.Type type)
        {
            if (visual == null)
            {
                return null;
            }

            if (visual.GetType() == type)
            {
                return visual;
            }

            (visual as FrameworkElement)?.ApplyTemplate();
            Visual foundElement = null;

            // Children are counted after ApplyTemplate above, so parts of the template such as a
            // ScrollViewer exist even before layout has run.
            for (var i = 0; i < VisualTreeHelper.GetChildrenCount(visual); i++)
            {
                var child = VisualTreeHelper.GetChild(visual, i) as Visual;
                // The first match in child order wins and ends the loop.
                foundElement = GetDescendantByType(child, type);
                if (foundElement != null)
                {
                    break;
                }
            }

            return foundElement;
        }
    }
}
