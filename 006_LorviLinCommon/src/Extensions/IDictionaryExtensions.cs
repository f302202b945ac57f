/*
 * Looks the key up once through TryGetValue and returns the stored value or the supplied default,
 * which is default(TValue) when omitted.
 */
namespace LorviLin.Common.Extensions
{
    using System.Collections.Generic;

    public static class IDictionaryExtensions
    {
        public static TValue GetValueOrDefault<TKey, TValue>(
            this IDictionary<TKey, TValue> dictionary,
            TKey key,
            TValue defaultValue = default)
        {
            return dictionary.TryGetValue(key, out TValue value) ? value : defaultValue;
        }
    }
}
