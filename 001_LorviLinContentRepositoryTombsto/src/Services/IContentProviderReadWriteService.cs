using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// A read service whose entries can be added, changed and deleted.
    /// </summary>
    public interface IContentProviderReadWriteService : IContentProviderReadService
    {
        (bool, string) HasConflictingField(IFieldID inputField, string databaseName);
        Task InsertOrUpdateTombstonesAsync(List<InsertOrUpdateTombstone> tombstones);
        void AddNewTombstone(InsertOrUpdateTombstone tombstone);
        void UpdateTombstone(InsertOrUpdateTombstone tombstone);
        void DeleteTombstone(ITombstoneID id);
    }
}
