/*
 * A null-object template with no name, layout, script or shape data. ContainsShapeData is false so
 * callers can tell it apart, and GetShapeData returns a new empty array rather than null.
 */
namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    public class EmptyContentTemplate : IContentTemplate
    {
        public string Name => null;

        public string RecommendedLayoutName => null;

        public int RecommendedNumberOfItemsPerSlide => 0;
        public string CanOnlyBeUsedWhenNotEmpty => null;
        public string CanOnlyBeUsedWhenEmpty => null;
        public bool ConvertShapeToImage => false;

        public byte[] GetShapeData()
        {
            return new byte[] { };
        }

        public bool OnePerSlide()
        {
            return false;
        }

        public string Script => null;

        public bool ContainsShapeData => false;
    }
}
