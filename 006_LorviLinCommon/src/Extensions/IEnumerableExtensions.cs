using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;

namespace LorviLin.Common.Extensions
{
    public static class IEnumerableExtensions
    {
        /// <summary>
        /// A sequence holding only this item.
        /// </summary>
        public static IEnumerable<T> Yield<T>(this T item)
        {
            yield return item;
        }

        public static void ForEach<T>(this IEnumerable<T> items, Action<T> action)
        {
            foreach (var item in items)
            {
                action(item);
            }
        }

        /// <summary>
        /// Waits for all the tasks and joins their lists, in the order of the tasks.
        /// </summary>
        public static async Task<List<T>> MergeTasksResultsAsync<T>(this IEnumerable<Task<List<T>>> tasks)
        {
            var results = await Task.WhenAll(tasks);
            return results.SelectMany(result => result).ToList();
        }

        public static IOrderedEnumerable<T> ThenBy<T, TKey>(this IOrderedEnumerable<T> items, Func<T, TKey> keySelector, bool ascending)
        {
            return ascending ? items.ThenBy(keySelector) : items.ThenByDescending(keySelector);
        }
    

        public static ObservableCollection<T> ToObservableCollection<T>(this IEnumerable<T> items)
        {
            return new ObservableCollection<T>(items);
        }

        /// <summary>
        /// The distinct items, in an observable set.
        /// </summary>
        public static LorviLin.Common.Wpf.ObservableSet<T> ToObservableSet<T>(this IEnumerable<T> items)
        {
            return new LorviLin.Common.Wpf.ObservableSet<T>(new HashSet<T>(items));
        }

        /// <summary>
        /// The items by key, each key with its items in their order.
        /// </summary>
        public static Dictionary<TKey, List<T>> ToDictionaryGroup<T, TKey>(this IEnumerable<T> items, Func<T, TKey> keySelector)
        {
            return items.GroupBy(keySelector).ToDictionary(group => group.Key, group => group.ToList());
        }

        /// <summary>
        /// A list of the items; none when there is no sequence.
        /// </summary>
        public static List<T> ToSaferList<T>(this IEnumerable<T> items)
        {
            return items?.ToList() ?? new List<T>();
        }

        /// <summary>
        /// A dictionary of the items where a repeated key keeps its last value; empty when there is no sequence.
        /// </summary>
        public static Dictionary<TKey, TValue> ToSaferDictionary<T, TKey, TValue>(this IEnumerable<T> items, Func<T, TKey> keySelector, Func<T, TValue> valueSelector)
        {
            var dictionary = new Dictionary<TKey, TValue>();
            foreach (var item in items ?? Enumerable.Empty<T>())
            {
                dictionary[keySelector(item)] = valueSelector(item);
            }
            return dictionary;
        }

        /// <summary>
        /// The first item of each key, in their order.
        /// </summary>
        public static IEnumerable<T> DistinctBy<T, TKey>(this IEnumerable<T> items, Func<T, TKey> keySelector)
        {
            var seen = new HashSet<TKey>();
            return items.Where(item => seen.Add(keySelector(item)));
        }

        /// <summary>
        /// The keys held by more than one item, each once.
        /// </summary>
        public static List<TKey> GetDuplicateKeys<T, TKey>(this IEnumerable<T> items, Func<T, TKey> keySelector)
        {
            return items.GroupBy(keySelector).Where(group => group.Count() > 1).Select(group => group.Key).ToList();
        }

        /// <summary>
        /// The items as one line of text, separated by commas, for the logs.
        /// </summary>
        public static string Dump<T>(this IEnumerable<T> items)
        {
            return string.Join(", ", items);
        }

        /// <summary>
        /// Sorts by the key, from the greatest when descending.
        /// </summary>
        public static IOrderedEnumerable<T> OrderBy<T, TKey>(this IEnumerable<T> source, Func<T, TKey> keySelector, bool descending)
        {
            return descending ? source.OrderByDescending(keySelector) : source.OrderBy(keySelector);
        }
    }
}
