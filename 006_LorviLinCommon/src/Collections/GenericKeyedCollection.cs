/*
 * KeyedCollection whose key is extracted from each item by a delegate given at construction;
 * instances are built only through the FromEnumerable factory.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.Collections
{
    public class GenericKeyedCollection<TKey, TValue> : KeyedCollection<TKey, TValue>
    {
        private readonly Func<TValue, TKey> _innerGetKeyForItem;

        private GenericKeyedCollection(Func<TValue, TKey> innerGetKeyForItem)
        {
            _innerGetKeyForItem = innerGetKeyForItem;
        }

        protected override TKey GetKeyForItem(TValue item)
        {
            return _innerGetKeyForItem.Invoke(item);
        }

        /// <summary>
        /// The factory has its own type parameters, so the result's key and item types come from T1
        /// and T2, not from the enclosing TKey and TValue. Adding two items with the same key
        /// throws ArgumentException.
        /// </summary>
        public static GenericKeyedCollection<T1, T2> FromEnumerable<T1, T2>(Func<T2, T1> innerGetKeyFromItem, IEnumerable<T2> values)
        {
            GenericKeyedCollection<T1, T2> keyedCollection =
                new GenericKeyedCollection<T1, T2>(innerGetKeyFromItem);

            values.ForEach(keyedCollection.Add);

            return keyedCollection;
        }

        public TValue SaferGetValueOrDefault(TKey key, TValue defaultValue)
        {
            // KeyedCollection.Contains throws on a null key, so the null check must come first.
            if (key != null && Contains(key))
            {
                return this[key];
            }

            return defaultValue;
        }
    }
}
