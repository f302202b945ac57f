using System.Threading.Tasks;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal interface IDataFileReader
    {
        Task<FileResults> GetFileResultsAsync();
        void InvalidateDataCache();
    }
}
