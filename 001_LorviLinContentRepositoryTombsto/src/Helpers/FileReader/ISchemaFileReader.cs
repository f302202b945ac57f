using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal interface ISchemaFileReader
    {
        Task<List<Field>> GetFieldsAsync();
    }
}
