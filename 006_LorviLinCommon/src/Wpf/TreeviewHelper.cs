/*
 * Walks a TreeView along a path of child indexes, expanding each level and bringing the container
 * at the next index into view, so the target node ends up generated and visible. At each level it
 * finds the items host panel through the ItemsPresenter. It then takes the generated container at
 * the index as the next level to descend into.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using LorviLin.Common.Collections;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.Wpf
{
    public static class TreeviewHelper
    {
        public static void HighlightTreeViewNode(NodePath nodePath, TreeView treeView)
        {
            // Null arguments return at once, and an empty path leaves the tree unchanged.
            if (treeView == null || nodePath == null)
            {
                return;
            }

            ItemsControl currentItem = treeView;
            foreach (int itemIndexToFocus in nodePath.Path)
            {
                // The item is expanded first so its children can be generated and found below.
                TryExpandTreeViewItem(currentItem);
                currentItem.ApplyTemplate();
                // The ItemsPresenter is looked up by its template part name first. If that fails,
                // the visual tree is searched, and if it is still missing a layout pass is forced
                // and the search is repeated.
                var itemsPresenter = currentItem.Template.FindName("ItemsHost", currentItem) as ItemsPresenter;
                if (itemsPresenter != null)
                {
                    itemsPresenter.ApplyTemplate();
                }
                else
                {
                    itemsPresenter = currentItem.FindFirstMatchingDescendent<ItemsPresenter>(null);
                    if (itemsPresenter == null)
                    {
                        currentItem.UpdateLayout();
                        itemsPresenter = currentItem.FindFirstMatchingDescendent<ItemsPresenter>(null);
                    }
                }

                // The items host panel is taken to be the first visual child of the presenter.
                var itemsHostPanel = (Panel)VisualTreeHelper.GetChild(itemsPresenter, 0);
                var children = itemsHostPanel.Children;

                Func<ItemsControl, ItemsControl> getUiContainerByIndex = (itemsControl =>
                    (ItemsControl)itemsControl.ItemContainerGenerator.ContainerFromIndex(itemIndexToFocus));

                if (itemsHostPanel is VirtualizingPanel virtualizingPanel)
                {
                    // A virtualizing panel may not have created the container yet, so the index is
                    // brought into view before ContainerFromIndex is asked for it.
                    virtualizingPanel.BringIndexIntoViewPublic(itemIndexToFocus);
                    currentItem = getUiContainerByIndex(currentItem);
                }
                else
                {
                    // A panel that does not virtualize already holds every container, so the
                    // container can be fetched first and then scrolled into view.
                    currentItem = getUiContainerByIndex(currentItem);
                    currentItem.BringIntoView();
                }
            }
        }

        private static void TryExpandTreeViewItem(ItemsControl container)
        {
            var treeViewItem = container as TreeViewItem;
            if (treeViewItem != null && !treeViewItem.IsExpanded)
            {
                treeViewItem.SetValue(TreeViewItem.IsExpandedProperty, true);
            }
        }
    }
}
