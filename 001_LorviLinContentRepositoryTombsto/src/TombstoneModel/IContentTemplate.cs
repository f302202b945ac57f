namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    /// <summary>
    /// A shape saved with its script and insertion settings.
    /// </summary>
    public interface IContentTemplate
    {
        string Name { get; }
        string RecommendedLayoutName { get; }
        int RecommendedNumberOfItemsPerSlide { get; }
        string CanOnlyBeUsedWhenNotEmpty { get; }
        string CanOnlyBeUsedWhenEmpty { get; }
        bool ConvertShapeToImage { get; }
        string Script { get; }
        bool ContainsShapeData { get; }
        byte[] GetShapeData();
        bool OnePerSlide();
    }
}
