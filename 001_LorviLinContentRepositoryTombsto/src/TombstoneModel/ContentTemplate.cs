/*
 * A serializable template exchanged with the LorviLin API connector. Its shape data travels as
 * base64 text in Content and is decoded on demand.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    [Serializable]
    [SerializedIn("LorviLinApiConnector", Method.Serialize, "Exchanges with content providers")]
    public class ContentTemplate : IContentTemplate
    {
        public string Name { get; set; }
        public string Content { get; set; }
        public int RecommendedNumberOfItemsPerSlide { get; set; }
        public string CanOnlyBeUsedWhenNotEmpty { get; set; }
        public string CanOnlyBeUsedWhenEmpty { get; set; }
        public bool ConvertShapeToImage { get; set; }
        public string RecommendedLayoutName { get; set; }
        public string Script { get; set; }

        public bool ContainsShapeData => true;

        public byte[] GetShapeData()
        {
            // Decodes Content into a new array on every call. Invalid base64 makes Convert throw
            // FormatException, and null Content throws ArgumentNullException.
            return Convert.FromBase64String(Content);
        }

        public bool OnePerSlide()
        {
            // Returns true only when the count is exactly 1; 0 or any other count gives false.
            return RecommendedNumberOfItemsPerSlide == 1;
        }
    }
}
