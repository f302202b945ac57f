using System.Collections.Generic;

namespace LorviLin.ContentRepository.Tombstone.PossibleValues
{
    /// <summary>
    /// Possible values of a filter that take in those of the same filter on other sources.
    /// </summary>
    public interface IMergeable
    {
        void Merge(IEnumerable<IMergeable> otherPossibleValuesEnumerable);
    }
}
