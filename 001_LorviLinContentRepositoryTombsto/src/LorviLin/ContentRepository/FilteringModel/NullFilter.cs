using LorviLin.ContentRepository.Tombstone.PossibleValues;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// Keeps only the items whose value for the field is not set.
    /// </summary>
    public class NullFilter : Filter
    {
        public NullFilter(IField field, IMergeable possibleValues) : base(field, possibleValues)
        {
            GetNullValues = true;
        }
    }
}
