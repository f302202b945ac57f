/*
 * Extra settings stored with a content template and serialized as JSON: a recommended item count
 * per slide and layout, empty or non-empty usage conditions, and conversion of shapes to images.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Services {
    [Serializable]
    [SerializedIn("ContentTemplateLoaderBase", Method.JSON, "")]
    public class TemplateAdditionalDataDto
    {
        public int RecommendedNumberOfItemsPerSlide { get; set; }
        public string RecommendedLayoutName { get; set; }
        public string CanOnlyBeUsedWhenNotEmpty { get; set; }
        public string CanOnlyBeUsedWhenEmpty { get; set; }
        public bool ConvertShapeToImage { get; set; }
    }
}
