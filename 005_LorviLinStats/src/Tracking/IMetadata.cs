/*
 * Supplies the metadata strings attached to a tracked statistic.
 */
namespace LorviLin.Stats.Tracking
{
    public interface IMetadata
    {
        /// <summary>
        /// StatsTracker copies this array into Statistic.Metadata; a null metadata object yields an
        /// empty list.
        /// </summary>
        string[] Metadata { get; }
    }
}
