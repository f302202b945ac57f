/*
 * Adapts a CsvHelper reader row to IRowWrapper: each getter reads the named column through
 * GetField with the requested type, so CsvHelper does the conversion and raises any error for a
 * missing column or an unparseable value.
 */
using CsvHelper;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    public class CsvRowWrapper : IRowWrapper
    {
        private readonly IReaderRow _csvRow;

        public CsvRowWrapper(IReaderRow csvRow)
        {
            _csvRow = csvRow;
        }

        public bool GetBoolValue(string fieldName)
        {
            return _csvRow.GetField<bool>(fieldName);
        }

        public string GetStringValue(string fieldName)
        {
            return _csvRow.GetField<string>(fieldName);
        }

        public System.DateTime GetDateTimeValue(string fieldName)
        {
            return _csvRow.GetField<System.DateTime>(fieldName);
        }

        public double GetDoubleValue(string fieldName)
        {
            return _csvRow.GetField<double>(fieldName);
        }
    }
}
