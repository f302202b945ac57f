using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// A content source known by its location, with the "Database" filter that selects it.
    /// </summary>
    public interface IContentProvider
    {
        string GetDataSourceLocation();
        IFilter GetServiceNameFilter();
    }
}
