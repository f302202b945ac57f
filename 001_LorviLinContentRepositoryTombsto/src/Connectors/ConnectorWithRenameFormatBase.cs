/*
 * Abstract base for connectors that keep their content templates through an
 * IContentTemplateHelper. Subclasses supply schema, search, possible values, image download,
 * accessibility and name validation, and the base implements saving, deleting and renaming
 * templates. Each of those three wraps one synchronous helper call in Task.Run and awaits it. The
 * helper's work therefore runs on the thread pool, and any exception it throws surfaces at the
 * caller's await.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.Enums;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Features;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    internal abstract class ConnectorWithRenameFormatBase : IConnector, INameValidatorProvider, IRenameFormat
    {
        /// <summary>
        /// Set once by the constructor; the three template methods below all route through it.
        /// </summary>
        protected readonly IContentTemplateHelper ContentTemplateHelper;

        public abstract string SourceUri { get; }
        public abstract string ConfigurationFolderLocation { get; }
        public abstract DataSourceFeatures Features { get; }
        public abstract INameValidator GetNameValidator();
        public abstract Task<List<Field>> GetSchemaAsync();
        public abstract Task<List<IContentTemplate>> GetTemplatesAsync();
        public abstract Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = default, int? skip = default, IFilter sortFilter = null, bool ascending = true);
        public abstract Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters);
        public abstract Task<string> DownloadImageToLocalPathAsync(string imageIdentifier);
        public abstract Task<AccessibilityType> GetAccessibilityAsync();

        protected ConnectorWithRenameFormatBase(IContentTemplateHelper contentTemplateHelper)
        {
            ContentTemplateHelper = contentTemplateHelper;
        }

        public async Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile)
        {
            await Task.Run(() => ContentTemplateHelper.SaveContentTemplate(template, onlyShapeDataFile));
        }

        public async Task DeleteTemplateAsync(string templateName)
        {
            await Task.Run(() => ContentTemplateHelper.DeleteTemplate(templateName));
        }

        /// <summary>
        /// Renames a format by name; whatever the helper does with a missing or duplicate name is
        /// what callers see.
        /// </summary>
        public async Task RenameFormatAsync(string formatName, string newName)
        {
            await Task.Run(() => ContentTemplateHelper.RenameFormat(formatName, newName));
        }
    }
}
