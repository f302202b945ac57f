using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// Several tombstone databases served as one.
    /// </summary>
    public interface ICompositeContentProviderService : IContentProviderReadWriteService, IContentProviderAdministrationService, IContentProviderExportService
    {
        List<string> GetEditableServiceNames();
        Task<List<IFilter>> GetOrderedFiltersOnSubServiceAsync(List<IFilter> activeFilters, string subServiceName);
    }
}
