/*
 * Builds one content template from a single stored template. Subclasses say where the name, binary
 * content, additional-data JSON and script come from, and GetContentTemplate combines them. The
 * binary content is required, and any error while reading it propagates. The additional data and
 * script are optional: a null from the subclass or any exception leaves them empty, and the
 * problem is only logged.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.Tombstone.Services;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public abstract class ContentTemplateLoaderBase : IContentTemplateLoader
    {
        /// <summary>
        /// Strips the extension from the subclass's file name, so "Agenda.bin" gives "Agenda". The
        /// value is recomputed on each access.
        /// </summary>
        protected string TemplateName
            => Path.GetFileNameWithoutExtension(GetTemplateNameWithExtension());

        protected abstract string GetTemplateNameWithExtension();
        protected abstract byte[] GetTemplateContent();
        protected abstract string GetAdditionalDataJson();
        protected abstract string GetTemplateScript();

        public IContentTemplate GetContentTemplate()
        {
            var additionalData = TryGetAdditionalData();

            // With no usable additional data the template gets defaults: an empty layout name,
            // zero items per slide, both usage flags null and ConvertShapeToImage false.
            return new ContentTemplate
            {
                Name = TemplateName,
                Content = Convert.ToBase64String(GetTemplateContent()),
                RecommendedLayoutName = additionalData?.RecommendedLayoutName ?? string.Empty,
                RecommendedNumberOfItemsPerSlide = additionalData?.RecommendedNumberOfItemsPerSlide ?? 0,
                CanOnlyBeUsedWhenNotEmpty = additionalData?.CanOnlyBeUsedWhenNotEmpty,
                CanOnlyBeUsedWhenEmpty = additionalData?.CanOnlyBeUsedWhenEmpty,
                ConvertShapeToImage = additionalData?.ConvertShapeToImage ?? false,
                Script = TryGetTemplateScript()
            };
        }

        private TemplateAdditionalDataDto TryGetAdditionalData()
        {
            try
            {
                var data = GetAdditionalDataJson();
                if (data == null)
                {
                    Log.Info($"Additional data file does not exist for template {TemplateName}");
                    return null;
                }

                // Malformed JSON throws here and falls into the catch below, so it is treated the
                // same as a missing file.
                return JsonConvert.DeserializeObject<TemplateAdditionalDataDto>(data);
            }

            catch (Exception e)
            {
                Log.Warning($"Failed to read additional data for template {TemplateName}: {e.Message}");
                return null;
            }
        }

        private string TryGetTemplateScript()
        {
            try
            {
                var script = GetTemplateScript();
                if (script != null)
                {
                    return script;
                }

                Log.Info($"Script file does not exist for template {TemplateName}");
                return null;
            }

            catch (Exception e)
            {
                Log.Warning($"Failed to read script for template {TemplateName}: {e.Message}");
                return null;
            }
        }
    }
}
