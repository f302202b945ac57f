using System;
using System.Collections.Generic;
using System.Linq;

namespace LorviLin.Common.Helpers
{
    public static class DictionaryDisposal
    {
        /// <summary>
        /// Disposes every disposable value, then empties the dictionary.
        /// </summary>
        public static void DisposeDictionnary<TKey, TValue>(this Dictionary<TKey, TValue> dictionary)
        {
            foreach (var value in dictionary.Values.ToList())
                (value as IDisposable)?.Dispose();
            dictionary.Clear();
        }
    }
}
