/*
 * A template built in memory from raw shape bytes for saving, either with fixed defaults for a new
 * template or with settings copied from an existing one.
 */
namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    public class ContentTemplateForSave : IContentTemplate
    {
        /// <summary>
        /// GetShapeData returns this array as it is, and the class never copies or checks it.
        /// </summary>
        private readonly byte[] _data;
        public string Name { get; }
        public int RecommendedNumberOfItemsPerSlide { get; }
        public string CanOnlyBeUsedWhenNotEmpty { get; }
        public string CanOnlyBeUsedWhenEmpty { get; }
        public bool ConvertShapeToImage { get; }
        public string RecommendedLayoutName { get; }
        public string Script { get; }

        public bool ContainsShapeData => true;

        public ContentTemplateForSave(string name, byte[] data, string currentLorviLinVersion)
        {
            Name = name;
            _data = data;
            RecommendedNumberOfItemsPerSlide = 0;
            RecommendedLayoutName = "Blank";
            CanOnlyBeUsedWhenNotEmpty = null;
            CanOnlyBeUsedWhenEmpty = null;
            ConvertShapeToImage = false;
            // Stores the version passed in as a minimum-version marker in the script, as the text
            // "// MinLorviLinVersion=" followed by that version.
            Script = "// MinLorviLinVersion=" + currentLorviLinVersion;
        }

        /// <summary>
        /// Copies only the name, item count, layout and script. The two CanOnlyBeUsed conditions
        /// stay null and ConvertShapeToImage stays false, whatever the source holds.
        /// </summary>
        public ContentTemplateForSave(IContentTemplate source, byte[] data)
        {
            Name = source.Name;
            RecommendedNumberOfItemsPerSlide = source.RecommendedNumberOfItemsPerSlide;
            RecommendedLayoutName = source.RecommendedLayoutName;
            Script = source.Script;
            _data = data;
        }

        public byte[] GetShapeData()
        {
            return _data;
        }

        public bool OnePerSlide()
        {
            return RecommendedNumberOfItemsPerSlide == 1;
        }
    }
}
