using System.Collections.Generic;

namespace LorviLin.ContentRepository.FilteringModel.Comparers
{
    /// <summary>
    /// Fields of different databases are the same field when their display name and type match.
    /// </summary>
    public class DefaultFieldComparer : IEqualityComparer<IField>
    {
        public static readonly DefaultFieldComparer Instance = new DefaultFieldComparer();

        public static bool Equals(IFieldID x, IFieldID y)
        {
            if (x == null || y == null)
            {
                return ReferenceEquals(x, y);
            }

            return x.FriendlyName == y.FriendlyName && x.Type == y.Type;
        }

        bool IEqualityComparer<IField>.Equals(IField x, IField y) => Equals(x, y);

        int IEqualityComparer<IField>.GetHashCode(IField field) => (field.FriendlyName?.GetHashCode() ?? 0) ^ field.Type.GetHashCode();
    }
}
