/*
 * One tracked event: the action, a count, when it happened and any metadata strings.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common;
using LorviLin.Common.Attributes;

namespace LorviLin.Stats.Tracking
{
    [Serializable]
    public class Statistic
    {
        public LorviLinActions Feature;
        public int Count;
        public DateTimeOffset Timestamp;
        public IList<string> Metadata;

        /// <remarks>This is empty ctor to please xml serializer. Do not use.</remarks>
        public Statistic() { }

        public Statistic(LorviLinActions feature, int count, DateTimeOffset timestamp, params string[] metadata)
        {
            Feature = feature;
            Count = count;
            Timestamp = timestamp;
            // A null array, which is what the tracker passes when there is no metadata, is stored
            // as an empty list.
            Metadata = metadata ?? new string[0];
        }
    }
}
