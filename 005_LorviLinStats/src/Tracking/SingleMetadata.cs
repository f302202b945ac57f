/*
 * Metadata holding exactly one string.
 */
namespace LorviLin.Stats.Tracking
{
    public class SingleMetadata : IMetadata
    {
        public string[] Metadata { get; }
        public SingleMetadata(string singleMetadata)
        {
            Metadata = new[]{ singleMetadata };
        }
    }
}
