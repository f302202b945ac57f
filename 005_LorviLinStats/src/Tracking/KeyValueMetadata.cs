/*
 * Formats key/value pairs into one metadata string.
 */
using System;
using System.Linq;

namespace LorviLin.Stats.Tracking
{
    public class KeyValueMetadata: IMetadata
    {
        public string[] Metadata { get; }
        public KeyValueMetadata(params (string,string)[] keyValuePairs)
        {
            // For example, ("Link type", "x") and ("Count", "3") become the single element "Link
            // type: x, Count: 3".
            var metadata = keyValuePairs.Select(kvp => $"{kvp.Item1}: {kvp.Item2}");
            Metadata = new[] { String.Join(", ", metadata) };
        }
    }
}
