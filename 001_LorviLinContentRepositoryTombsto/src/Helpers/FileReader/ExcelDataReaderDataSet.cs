// Stands in for the ExcelDataReader.DataSet package, which no registry serves: the AsDataSet call
// the Excel file readers make, with the two settings they pass. Own code written from its callers.
using System;
using System.Data;

namespace ExcelDataReader
{
    internal class ExcelDataSetConfiguration
    {
        public Func<IExcelDataReader, ExcelDataTableConfiguration> ConfigureDataTable { get; set; }
        public Func<IExcelDataReader, int, bool> FilterSheet { get; set; }
    }

    internal class ExcelDataTableConfiguration
    {
        public bool UseHeaderRow { get; set; }
    }

    internal static class ExcelDataReaderExtensions
    {
        /// <summary>
        /// One table a sheet that FilterSheet keeps. With UseHeaderRow the first row names the
        /// columns; otherwise they are named Column0, Column1...
        /// </summary>
        public static DataSet AsDataSet(this IExcelDataReader reader, ExcelDataSetConfiguration configuration)
        {
            var dataSet = new DataSet();
            var sheetIndex = 0;
            do
            {
                if (configuration.FilterSheet?.Invoke(reader, sheetIndex) == false)
                {
                    continue;
                }

                var useHeaderRow = configuration.ConfigureDataTable?.Invoke(reader)?.UseHeaderRow ?? false;
                var table = dataSet.Tables.Add(reader.Name);
                while (reader.Read())
                {
                    if (table.Columns.Count == 0)
                    {
                        for (var i = 0; i < reader.FieldCount; i++)
                        {
                            table.Columns.Add(useHeaderRow ? Convert.ToString(reader.GetValue(i)) : "Column" + i, typeof(object));
                        }
                        if (useHeaderRow)
                        {
                            continue;
                        }
                    }
                    var values = new object[table.Columns.Count];
                    for (var i = 0; i < values.Length && i < reader.FieldCount; i++)
                    {
                        values[i] = reader.GetValue(i) ?? DBNull.Value;
                    }
                    table.Rows.Add(values);
                }
            } while (sheetIndex++ >= 0 && reader.NextResult());

            return dataSet;
        }
    }
}
