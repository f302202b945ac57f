using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// A content source of the library pane: a read service with templates and image downloads.
    /// </summary>
    public interface IContentProviderReadServiceWithTemplates : IContentProviderReadService, INameValidatorProvider
    {
        DataSourceFeatures Features { get; }
        string GetTemplateFilesLocation();
        Task<List<IContentTemplate>> GetTemplatesAsync();
        Task SaveTemplateAsync(IContentTemplate template, bool onlyShapeDataFile);
        Task DeleteTemplateAsync(string templateName);
        Task RenameFormatAsync(string formatName, string newName);
        Task<string> DownloadImageToLocalPathAsync(string imageIdentifier);
    }
}
