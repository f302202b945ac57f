using System.Collections.Generic;

namespace LorviLin.ContentRepository.FilteringModel.Comparers
{
    /// <summary>
    /// Filters are the same when their fields are.
    /// </summary>
    public class DefaultFilterComparer : IEqualityComparer<IFilter>
    {
        public static readonly DefaultFilterComparer Instance = new DefaultFilterComparer();

        public static bool Equals(IFilter x, IFilter y) => DefaultFieldComparer.Equals(x?.Field, y?.Field);

        bool IEqualityComparer<IFilter>.Equals(IFilter x, IFilter y) => Equals(x, y);

        int IEqualityComparer<IFilter>.GetHashCode(IFilter filter) => ((IEqualityComparer<IField>)DefaultFieldComparer.Instance).GetHashCode(filter.Field);
    }
}
