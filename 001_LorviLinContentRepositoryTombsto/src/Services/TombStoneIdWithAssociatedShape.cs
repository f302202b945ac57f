/*
 * Pairs a tombstone ID with its shape bytes. Both stay settable after construction, and the array
 * reference is stored as given.
 */
namespace LorviLin.ContentRepository.Tombstone.Services
{
    public class TombStoneIdWithAssociatedShape
    {
        public TombStoneIdWithAssociatedShape(ITombstoneID tombstoneId, byte[] shape)
        {
            TombstoneId = tombstoneId;
            Shape = shape;
        }
        public ITombstoneID TombstoneId { get; set; }
        public byte[] Shape { get; set; }
    }
}
