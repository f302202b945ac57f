/*
 * Observable collection that keeps its items distinct by silently ignoring inserts and
 * replacements that would duplicate an item.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace LorviLin.Common.Wpf
{
    // workaround for use on WPF UI of clones of PowerPoint Top Toolbar
    public class ObservableSet<T> : ObservableCollection<T>
    {
        public ObservableSet(ISet<T> set) : base(set)
        {
        }

        protected override void InsertItem(int index, T item)
        {
            // Duplicates are dropped without an exception or a change notification.
            if (Contains(item))
            {
                return;
            }
            base.InsertItem(index, item);
        }

        protected override void SetItem(int index, T item)
        {
            var previousIndex = IndexOf(item);

            // Example: in [a, b], setting index 0 to b is ignored, while setting index 1 to b goes
            // through.
            if (previousIndex >= 0 && previousIndex != index)
            {
                return;
            }
            base.SetItem(index, item);
        }

        public bool SetEquals(IEnumerable<T> other)
        {
            // Compares ignoring order and duplicates in other.
            var hashSet = new HashSet<T>(this);
            var otherSet = new HashSet<T>(other);
            return hashSet.SetEquals(otherSet);
        }
    }
}
