/*
 * Wraps a collection in a live-sorting view ordered ascending by the items themselves; the empty
 * property name makes the sort compare whole items, which is why T must be IComparable.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Data;

namespace LorviLin.Common.Wpf;

public static class CollectionViewHelper
{
    public static ICollectionView GetDefaultLiveSortingCollectionViewFrom<T>(Collection<T> source)
        where T : System.IComparable
    {
        var collection = new ListCollectionView(source)
        {
            IsLiveSorting = true,
            SortDescriptions = { new SortDescription(string.Empty, ListSortDirection.Ascending) }
        };

        return collection;
    }
}
