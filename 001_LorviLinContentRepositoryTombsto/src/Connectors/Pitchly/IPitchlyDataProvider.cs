using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    /// <summary>
    /// The Pitchly queries the Pitchly connector makes.
    /// </summary>
    internal interface IPitchlyDataProvider
    {
        Task<DatabaseSchema> GetSchemaAsync();
        Task<PitchlyRow[]> GetLimitedSearchResultsRowsAsync(PitchlyFilterDTO pitchlyFilterDto, int? limit, string after, string searchString, PitchlyField sortField = null, bool ascending = true);
        Task<PitchlyRecordConnectionDTO> GetSearchResultsTotalCountAsync(PitchlyFilterDTO pitchlyFilterDto, string searchString);
        Task<object> GetFieldMinValueAsync(PitchlyField field);
        Task<object> GetFieldMaxValueAsync(PitchlyField field);
    }
}
