/*
 * Caches one value per key. ConcurrentDictionary.GetOrAdd may build several Lazy wrappers in a
 * race, but only the stored one's Value runs the factory.
 */
using System;
using System.Collections.Concurrent;

namespace LorviLin.Common
{
    public class LazyConcurrentDictionary<TKey, TValue>
    {
        readonly ConcurrentDictionary<TKey, Lazy<TValue>> _concurrentDictionary;

        public LazyConcurrentDictionary()
        {
            _concurrentDictionary = new ConcurrentDictionary<TKey, Lazy<TValue>>();
        }

        public TValue GetOrAdd(TKey key, Func<TKey, TValue> valueFactory)
        {
            return _concurrentDictionary.GetOrAdd(key, k => new Lazy<TValue>(() => valueFactory(k))).Value;
        }
    }
}
