using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// Export of a local database to its remote folder.
    /// </summary>
    public interface IContentProviderExportService : IContentProvider
    {
        Task<List<IField>> GetOrderedFilterFieldsAsync();
        void ExportDatabase(string databaseName, IFolder tombstoneRemoteFolder, IEnumerable<StructuredPath> libaryRoots, ICancellable cancellable);
        void CleanCanceledDatabaseExport(string databaseName);
    }
}
