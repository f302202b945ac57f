/*
 * Reads a CSV data file into search results. The stream is parsed with CsvHelper under the
 * invariant culture, and the header row is checked against the expected column names. Each later
 * row is wrapped and passed to the base class's TryGetResultFromRowAsync. A row that throws is
 * counted and logged and does not stop the read, and the collected results are returned with that
 * count.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using CsvHelper;
using CsvHelper.Configuration;
using System.Linq;
using System;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
  internal class DataCsvFileReader : DataFileReaderBase
  {
    public DataCsvFileReader(IFile dataFile, ISchemaFileReader schemaFileReader, StructuredPath imagesFolderPath) : base(dataFile, schemaFileReader, imagesFolderPath) { }

    protected override async Task<FileResults> ReadDataAsync()
    {
      // The stream, text reader and CSV reader are disposed in reverse order only after the
      // awaited read finishes, so the whole file is consumed inside these blocks.
      using (Stream stream = DataFile.GetFileContent())
      using (StreamReader reader = new StreamReader(stream))
      using (CsvReader csvReader = CreateCsvReader(reader))
      {
        return await GetDataFromCsvAsync(csvReader);
      }
    }

    private static CsvReader CreateCsvReader(TextReader tr)
    {
      // With MissingFieldFound set to null, a row with fewer fields than the header does not make
      // CsvHelper raise its missing-field error.
      return new CsvReader(tr, new CsvConfiguration(CultureInfo.InvariantCulture) { MissingFieldFound = null });
    }

    private async Task<FileResults> GetDataFromCsvAsync(IReader csv)
    {
      List<SearchResult<byte[]>> data = new List<SearchResult<byte[]>>();
      int invalidRowCount = 0;

      // This must run before ReadAndCheckHeadersAsync, because CsvHelper builds its header name
      // index with this function when the header is read.
      SetCsvReaderCaseInsensitiveForHeaders(csv);

      await ReadAndCheckHeadersAsync(csv);

      // The header row has already been consumed, so each Read here moves to one data row.
      while (csv.Read())
      {
        try
        {
          ExceptionThrowingRowWrapperDecorator rowWrapper = new ExceptionThrowingRowWrapperDecorator(new CsvRowWrapper(csv));
          data.Add(await TryGetResultFromRowAsync(rowWrapper));
        }
        catch (InvalidColumnValueException e)
        {
          // A bad row only raises the count and logs a warning, and reading continues with the
          // next row. RawRow is the raw line number in the file.
          invalidRowCount++;
          Log.Warning($"Failed to retrieve result from CSV on line {csv.Context.RawRow} at column '{e.ColumnName}': {e.Message}");
        }
        catch (Exception e)
        {
          invalidRowCount++;
          Log.Warning($"Failed to retrieve result from CSV on line {csv.Context.RawRow} : {e.Message}");
        }
      }

      return new FileResults(data, invalidRowCount);
    }

    private static void SetCsvReaderCaseInsensitiveForHeaders(IReaderRow csv)
    {
      // Lower-casing each header lets column lookups by name ignore case.
      csv.Configuration.PrepareHeaderForMatch = (string header, int index) => header.ToLower();
    }

    private async Task ReadAndCheckHeadersAsync(IReader csv)
    {
      // CsvHelper needs a Read before ReadHeader can take the current record as the header row.
      csv.Read();
      csv.ReadHeader();
      string[] actualColumnNames = csv.Context.HeaderRecord;
      IEnumerable<string> expectedColumnNames = await GetExpectedColumnNamesAsync();
      // The comparison ignores case, so an expected 'Name' is satisfied by a 'NAME' header.
      IEnumerable<string> missingColumns = expectedColumnNames.Where((c) => !actualColumnNames.Contains(c, System.StringComparer.OrdinalIgnoreCase));

      // Missing columns are only logged and not thrown, so the read goes on regardless.
      foreach (string missingColumn in missingColumns)
      {
        Log.Error($"DYNAMIC LIBRARY ERROR: Column '{missingColumn}' not found in 'Data.csv'");
      }
    }
  }
}
