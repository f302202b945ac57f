/*
 * Reads a schema from the first worksheet of an Open XML workbook. The sheet is loaded into a
 * DataTable with its first row as headers, the headers are mapped to column indexes
 * case-insensitively, and each data row becomes one Field through a DataRowWrapper. The first row
 * that cannot be read is logged and stops the whole read with a ContentProviderException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Threading.Tasks;
using ExcelDataReader;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal class SchemaXlFileReader : SchemaFileReaderBase
    {
        public SchemaXlFileReader(IFile schemaFile) : base(schemaFile)
        { }

        protected override Task<List<Field>> ReadSchemaAsync()
        {
            using (Stream stream = SchemaFile.GetFileContent())
            using (IExcelDataReader reader = ExcelReaderFactory.CreateOpenXmlReader(stream))
            using (DataSet dataSet = reader.AsDataSet(GetExcelDataSetConfiguration()))
                return Task.FromResult(GetFields(dataSet.Tables[0]));
        }

        internal static ExcelDataSetConfiguration GetExcelDataSetConfiguration()
        {
            return new ExcelDataSetConfiguration()
            {
                ConfigureDataTable = (_) => new ExcelDataTableConfiguration()
                {
                    UseHeaderRow = true,
                },
                FilterSheet = (tableReader, tableindex) => tableindex == 0,
            };

        }

        private List<Field> GetFields(DataTable dataTable)
        {
            try
            {
                IDictionary<string, int> columnNameToIndex = GetColumnNameToIndex(dataTable);
                List<Field> fields = new List<Field>();
                for (int i = 0; i < dataTable.Rows.Count; i++)
                {
                    fields.Add(TryGetFieldFromDataRow(dataTable.Rows[i], i, columnNameToIndex));
                }
                return fields;
            }
            catch (Exception e)
            {
                throw new ContentProviderException($"Exception while reading schema excel file {SchemaFile.FullName}: {e.Message}");
            }
        }

        internal static IDictionary<string, int> GetColumnNameToIndex(DataTable dataTable)
        {
            // The map is case-insensitive, so a header written "name" still matches the "Name"
            // lookup; a repeated header makes Add throw, which GetFields turns into a
            // ContentProviderException.
            Dictionary<string, int> columnNameToIndex = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < dataTable.Columns.Count; i++)
            {
                columnNameToIndex.Add(dataTable.Columns[i].ColumnName, i);
            }
            return columnNameToIndex;
        }

        private static Field TryGetFieldFromDataRow(DataRow dataRow, int rowIndex, IDictionary<string, int> fieldNameToIndex)
        {
            try
            {
                ExceptionThrowingRowWrapperDecorator rowWrapper = new ExceptionThrowingRowWrapperDecorator(new DataRowWrapper(dataRow, fieldNameToIndex));
                return new Field()
                {
                    Name = rowWrapper.GetStringValue("Name"),
                    FriendlyName = rowWrapper.GetStringValue("FriendlyName"),
                    IsFilterable = rowWrapper.GetBoolValue("IsFilterable"),
                    IsRequired = rowWrapper.GetBoolValue("IsRequired"),
                    IsEditable = rowWrapper.GetBoolValue("IsEditable"),
                    Type = (FieldType)Enum.Parse(typeof(FieldType), rowWrapper.GetStringValue("Type")),
                };
            }
            catch (InvalidColumnValueException e)
            {
                // rowIndex counts data rows from zero, so the first row under the header is logged
                // as row 1.
                Log.Error($"failed to load schema row {rowIndex+1} at column '{e.ColumnName}' : {e.Message}");
                throw e.Capture();
            }
            catch (Exception e)
            {
                Log.Error($"failed to load schema row {rowIndex+1} : {e.Message}");
                throw e.Capture();
            }
        }
    }
}
