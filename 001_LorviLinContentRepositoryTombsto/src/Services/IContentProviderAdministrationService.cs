using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// Changes to the fields of a source. A null databaseName means every source.
    /// </summary>
    public interface IContentProviderAdministrationService : IContentProvider
    {
        void AddNewField(string name, FieldType type, bool isRequired, string databaseName);
        void EditField(IFieldID field, string newFriendlyName, bool isRequired, string databaseName);
        void FireMoveField(IFieldID field, IFieldID previousField, string databaseName);
        void DeleteField(IFieldID field, string databaseName);
    }
}
