using System;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    /// <summary>
    /// Typed access by column name to one row of a data or schema file.
    /// </summary>
    public interface IRowWrapper
    {
        bool GetBoolValue(string fieldName);
        string GetStringValue(string fieldName);
        DateTime GetDateTimeValue(string fieldName);
        double GetDoubleValue(string fieldName);
    }
}
