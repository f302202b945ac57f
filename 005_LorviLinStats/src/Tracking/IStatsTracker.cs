/*
 * Contract for recording an action with a count and optional metadata.
 */
namespace LorviLin.Stats.Tracking
{
    public interface IStatsTracker
    {
        void Track(LorviLinActions action, int count, IMetadata metadata);
    }
}
