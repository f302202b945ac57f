namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// What a source's items are inserted as.
    /// </summary>
    public enum ItemType
    {
        Shape,
        Image
    }
}
