using LorviLin.ContentRepository.Tombstone.PossibleValues;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// Keeps only the items whose value for the field is set.
    /// </summary>
    public class NotNullFilter : Filter
    {
        public NotNullFilter(IField field, IMergeable possibleValues) : base(field, possibleValues)
        {
        }
    }
}
