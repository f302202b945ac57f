using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.Enums;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// What a content source offers: its fields, a search over its items, the values of a field,
    /// image downloads, templates and access checks.
    /// </summary>
    internal interface IConnector
    {
        string SourceUri { get; }
        string ConfigurationFolderLocation { get; }
        DataSourceFeatures Features { get; }
        INameValidator GetNameValidator();
        Task<List<Field>> GetSchemaAsync();
        Task<List<IContentTemplate>> GetTemplatesAsync();
        Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile);
        Task DeleteTemplateAsync(string templateName);
        Task<SearchResults<byte[]>> GetSearchResultsAsync(List<IFilter> activeFilters, string searchString, int? limit = default, int? skip = default, IFilter sortFilter = null, bool ascending = true);
        Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, List<IFilter> activeFilters);
        Task<string> DownloadImageToLocalPathAsync(string imageIdentifier);
        Task<AccessibilityType> GetAccessibilityAsync();
    }
}
