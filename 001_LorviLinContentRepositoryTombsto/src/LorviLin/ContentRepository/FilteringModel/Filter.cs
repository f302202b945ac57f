using LorviLin.ContentRepository.Tombstone.PossibleValues;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// A field with the values it can take; the user's choice goes in FilteredValues.
    /// </summary>
    public class Filter : IFilter
    {
        public Filter(IField field, IMergeable possibleValues)
        {
            Field = field;
            PossibleValues = possibleValues;
        }

        public IField Field { get; }
        public IMergeable PossibleValues { get; }
        public IFilteredValues FilteredValues { get; set; }
        public bool GetNullValues { get; set; }
        public bool IsDynamic => false;
    }
}
