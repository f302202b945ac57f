/*
 * Pairs a field with its possible values and the currently selected filtered values, plus flags
 * for null values and dynamic behaviour.
 */
using LorviLin.ContentRepository.Tombstone.PossibleValues;

namespace LorviLin.ContentRepository.FilteringModel
{
    public interface IFilter
    {
        IField Field { get; }
        IMergeable PossibleValues { get; }
        IFilteredValues FilteredValues { get; set; }
        bool GetNullValues { get; set; }
        bool IsDynamic { get; }
    }
}
