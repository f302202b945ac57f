namespace LorviLin.ContentRepository.Tombstone
{
    /// <summary>
    /// Identifies an entry by its id within the database it comes from.
    /// </summary>
    public interface ITombstoneID
    {
        string Id { get; }
        string Database { get; }
    }
}
