/*
 * Immutable pairing of a schema field with the values a repository filter selects for it, built
 * when PitchlyConnector translates filters.
 */
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    public class PitchlyFieldFilter
    {
        internal PitchlyFieldFilter(PitchlyField field, IFilteredValues filteredValues)
        {
            Field = field;
            FilteredValues = filteredValues;
        }

        public PitchlyField Field { get; }
        public IFilteredValues FilteredValues { get; }
    }
}
