using System;
using System.Collections.Generic;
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
    }
}
