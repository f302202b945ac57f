/*
 * Builds update-timing metadata as one key/value string. The elapsed time is truncated to whole
 * milliseconds, so 1500.7 ms becomes "1500".
 */
using System;

namespace LorviLin.Stats.Tracking
{
    public class UpdateMetadata: IMetadata
    {
        public string[] Metadata { get; }
        public UpdateMetadata(TimeSpan elapsedTime, string linkType)
        {
            // For example, 1500.7 ms and link type "x" give "Update time (ms): 1500, Link type:
            // x".
            Metadata = new KeyValueMetadata(
                ("Update time (ms)", ((int)elapsedTime.TotalMilliseconds).ToString()),
                ("Link type", linkType)
            ).Metadata;
        }
    }

    /// <summary>
    /// Same as UpdateMetadata, with the cell count added as a third pair.
    /// </summary>
    public class TableUpdateMetadata : IMetadata
    {
        public string[] Metadata { get; }
        public TableUpdateMetadata(TimeSpan elapsedTime, string linkType, int numberCells)
        {
            Metadata = new KeyValueMetadata(
                ("Update time (ms)", ((int)elapsedTime.TotalMilliseconds).ToString()),
                ("Link type", linkType),
                ("Number of cells", numberCells.ToString())
            ).Metadata;
        }
    }
}
