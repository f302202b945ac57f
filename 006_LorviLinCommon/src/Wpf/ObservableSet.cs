/*
 * Keeps an ObservableCollection free of duplicate items by quietly dropping inserts and
 * replacements of values it already holds, so bound views still get change notifications while the
 * contents behave like a set.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace LorviLin.Common.Wpf
{
    public class ObservableSet<T> : ObservableCollection<T>
    {
        public ObservableSet(ISet<T> set) : base(set)
        {
        }

        protected override void InsertItem(int index, T item)
        {
            if (Contains(item))
            {
                return;
            }

            base.InsertItem(index, item);
        }

        protected override void SetItem(int index, T item)
        {
            // A slot can be replaced with the value it already holds, but a value already stored
            // at another index is ignored, so no duplicate appears.
            var existingIndex = IndexOf(item);
            if (existingIndex >= 0)
            {
                if (existingIndex != index)
                {
                    return;
                }
            }

            base.SetItem(index, item);
        }

        public bool SetEquals(IEnumerable<T> other)
        {
            var hashSet = new HashSet<T>(this);
            var otherHashSet = new HashSet<T>(other);
            return hashSet.SetEquals(otherHashSet);
        }
    }
}
