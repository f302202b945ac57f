/*
 * Reads the first worksheet of an Excel data file into search results. ExcelDataReader loads the
 * stream into a DataSet using the configuration from SchemaXlFileReader, and a
 * column-name-to-index map is built from the table. Each row is wrapped with that map and passed
 * to the base class's TryGetResultFromRowAsync. Every failing row is counted; missing-column and
 * invalid-value errors are logged once per column name, and any other error is logged for each
 * row.
 */
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using ExcelDataReader;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
  internal class DataXlFileReader : DataFileReaderBase
  {
    /// <summary>
    /// Rebuilt at the start of every table read and shared by all row wrappers of that read.
    /// </summary>
    private IDictionary<string, int> _columnNameToIndex;

    public DataXlFileReader(IFile dataFile, ISchemaFileReader schemaFileReader, StructuredPath imagesFolderPath) : base(dataFile, schemaFileReader, imagesFolderPath) { }

    protected override async Task<FileResults> ReadDataAsync()
    {
      using (Stream stream = DataFile.GetFileContent())
      {
        Log.Debug("Reading data excel file");
        using (IExcelDataReader reader = ExcelReaderFactory.CreateOpenXmlReader(stream))
        using (DataSet dataSet = reader.AsDataSet(SchemaXlFileReader.GetExcelDataSetConfiguration()))
        {
          // Only the first table is read, and any further sheets are ignored.
          return await ReadDataFromDataTableAsync(dataSet.Tables[0]);
        }
      }
    }

    private async Task<FileResults> ReadDataFromDataTableAsync(DataTable dataTable)
    {
      List<SearchResult<byte[]>> results = new List<SearchResult<byte[]>>();
      _columnNameToIndex = SchemaXlFileReader.GetColumnNameToIndex(dataTable);
      int invalidRowCount = 0;
      // Holds the columns already reported during this read, so a broken column yields one error
      // and not one per row.
      HashSet<string> invalidColumns = new HashSet<string>();

      for (int rowIndex = 0; rowIndex < dataTable.Rows.Count; rowIndex++)
      {
        try
        {
          ExceptionThrowingRowWrapperDecorator rowWrapper = new ExceptionThrowingRowWrapperDecorator(new DataRowWrapper(dataTable.Rows[rowIndex], _columnNameToIndex));
          results.Add(await TryGetResultFromRowAsync(rowWrapper));
        }
        catch (MissingColumnException e)
        {
          // The row is counted even when its log message is dropped as a repeat.
          invalidRowCount++;
          string message = $"this column does not exist in 'Data.xlsx'";
          LogInvalidColumnOnce(e.ColumnName, invalidColumns, message);
        }
        catch (InvalidColumnValueException e)
        {
          invalidRowCount++;
          string message = $"this column contains invalid value on line {rowIndex + 2} : {e.Message}";
          LogInvalidColumnOnce(e.ColumnName, invalidColumns, message);
        }
        catch (System.Exception e)
        {
          invalidRowCount++;
          // These errors are not deduplicated, so each failing row gets its own warning.
          Log.Warning($"Failed to retrieve result from Excel on line {rowIndex + 2} : {e.Message}");
        }
      }

      Log.Debug("Finished reading data excel file");
      return new FileResults(results, invalidRowCount);
    }

    /// <summary>
    /// Only the first message seen for a column is logged. Later failures in the same column are
    /// dropped, even when they occur on other lines or for another reason.
    /// </summary>
    private static void LogInvalidColumnOnce(string columnName, ISet<string> invalidColumns, string message)
    {
      if (invalidColumns.Contains(columnName))
      {
        return;
      }

      invalidColumns.Add(columnName);
      Log.Error($"DYNAMIC LIBRARY ERROR for column '{columnName}' : {message}");
    }
  }
}
