using System.Collections.Generic;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// IsRequired is the only member callers can change. The others describe the field and are
    /// read-only.
    /// </summary>
    public interface IField : IFieldID
    {
        string Name { get; }
        bool IsRequired { get; set; }
        bool IsEditable { get; }
        bool IsFilterable { get; }
        IDictionary<string, string> FieldNames { get; }

        /// <summary>
        /// The names of the databases in which this field exists
        /// </summary>
        ICollection<string> Databases { get; }
    }
}
