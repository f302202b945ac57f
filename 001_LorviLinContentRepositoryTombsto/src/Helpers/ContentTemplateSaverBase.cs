/*
 * Fixes the order in which a template is written to storage and lets subclasses supply each step.
 * PrepareSave runs first, then the shape data, then the additional data and script unless only the
 * shape file is wanted. It also serializes the additional-data fields to JSON in the form that
 * ContentTemplateLoaderBase reads back.
 */
using Newtonsoft.Json;
using LorviLin.ContentRepository.Tombstone.Services;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public abstract class ContentTemplateSaverBase : IContentTemplateSaver
    {
        protected readonly IContentTemplate Template;
        protected abstract void PrepareSave();
        protected abstract void SaveShape();
        protected abstract void SaveAdditionalData();
        protected abstract void SaveScript();

        protected ContentTemplateSaverBase(IContentTemplate template)
        {
            Template = template;
        }

        public void Save(bool onlyShapeDataFile)
        {
            PrepareSave();
            SaveShape();
            // When onlyShapeDataFile is true, the stored additional data and script files are left
            // as they were.
            if (onlyShapeDataFile)
            {
                return;
            }
            SaveAdditionalData();
            SaveScript();
        }

        public static string GetSerializedAdditionalData(IContentTemplate template)
        {
            return JsonConvert.SerializeObject(new TemplateAdditionalDataDto()
            {
                RecommendedNumberOfItemsPerSlide = template.RecommendedNumberOfItemsPerSlide,
                RecommendedLayoutName = template.RecommendedLayoutName,
                CanOnlyBeUsedWhenNotEmpty = template.CanOnlyBeUsedWhenNotEmpty,
                CanOnlyBeUsedWhenEmpty = template.CanOnlyBeUsedWhenEmpty,
                ConvertShapeToImage = template.ConvertShapeToImage
            });
        }
    }
}
