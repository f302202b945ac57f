/*
 * Base for readers that turn a data file into FileResults, with one SearchResult per row. Each
 * result is keyed by the row's Id column and dated by its LastModificationDate column, and it
 * carries one metadata entry per schema field. GetFileResultsAsync builds the result once, through
 * an async lazy on the thread pool. It first checks that the schema has at least one field and
 * then hands off to the subclass's ReadDataAsync. Later calls reuse that value until
 * InvalidateDataCache drops it. Subclasses turn each row into a result with
 * TryGetResultFromRowAsync, and they learn the required columns from GetExpectedColumnNamesAsync.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.ContentRepository.Tombstone.Connectors;
using LorviLin.ContentRepository.Tombstone.Services;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal abstract class DataFileReaderBase : IDataFileReader
    {
        protected readonly IFile DataFile;
        private readonly ISchemaFileReader _schemaFileReader;
        private readonly StructuredPath _imagesFolderPath;
        /// <summary>
        /// Null before the first GetFileResultsAsync call and after InvalidateDataCache; either way
        /// the next call builds a fresh lazy and rereads the file.
        /// </summary>
        private AsyncLazyWithoutExceptionCaching<FileResults> _data;
        private const string IdColumn = "Id";
        private const string LastmodificationdateColumn = "LastModificationDate";
        /// <summary>
        /// Types whose empty cell still goes through the switch as text; Boolean, Date and Double
        /// are absent, so an empty cell of those types yields null instead of a failed parse.
        /// </summary>
        private static readonly FieldType[] TextualTypes = { FieldType.ImagePath, FieldType.Text, FieldType.ConstrainedText, FieldType.ConstrainedTextList, FieldType.Id, FieldType.Unsupported };

        protected DataFileReaderBase(IFile dataFile, ISchemaFileReader schemaFileReader, StructuredPath imagesFolderPath)
        {
            DataFile = dataFile;
            _schemaFileReader = schemaFileReader;
            _imagesFolderPath = imagesFolderPath;
        }

        public async Task<FileResults> GetFileResultsAsync()
        {
            if (_data == null)
            {
                _data = AsyncLazyWithoutExceptionCaching<FileResults>.OnThreadPool(async () =>
                {
                    var fields = await _schemaFileReader.GetFieldsAsync();
                    // Checked inside the lazy, so it runs again every time the cache is rebuilt,
                    // and an empty schema stops the read before ReadDataAsync is called.
                    if (!fields.Any())
                    {
                        throw new ContentProviderException("The schema is empty. You need to define at least one field in the schema file (Schema.csv or Schema.xlsx)");
                    }

                    return await ReadDataAsync();
                });
            }
            return await _data.ValueAsync();
        }

        protected abstract Task<FileResults> ReadDataAsync();

        public void InvalidateDataCache()
        {
            _data = null;
        }

        protected async Task<SearchResult<byte[]>> TryGetResultFromRowAsync(IRowWrapper row)
        {
            var id = row.GetStringValue(IdColumn);
            // Id and date are read before the metadata, so a row with a bad value in either fails
            // before any field is converted; the preview is always left null.
            DateTime lastModificationDate = row.GetDateTimeValue(LastmodificationdateColumn);
            Dictionary<string, object> metadata = await GetMetadataAsync(row);
            return new SearchResult<byte[]>(id, lastModificationDate, preview: null, metadata: metadata);
        }

        private async Task<Dictionary<string, object>> GetMetadataAsync(IRowWrapper row)
        {
            IEnumerable<Field> fields = await _schemaFileReader.GetFieldsAsync();
            // ToDictionary throws ArgumentException if two schema fields share a name, and a row
            // missing a schema column fails through GetFieldValue.
            var metadata = fields.ToDictionary(f => f.Name, f => GetFieldValue(row, f));
            return metadata;
        }

        private object GetFieldValue(IRowWrapper row, IField field)
        {
            string strValue = row.GetStringValue(field.Name);

            // Example: an empty Double cell returns null here; an empty Text or ImagePath cell
            // continues and comes back as an empty string.
            if (string.IsNullOrEmpty(strValue) && !TextualTypes.Contains(field.Type))
            {
                return null;
            }
            switch (field.Type)
            {
                case FieldType.Boolean:
                    return row.GetBoolValue(field.Name);
                case FieldType.Text:
                case FieldType.ConstrainedText:
                case FieldType.ConstrainedTextList:
                case FieldType.Unsupported:
                case FieldType.Id:
                    return strValue;
                case FieldType.ImagePath:
                    string imageFilePath = strValue;
                    // An empty path stays empty rather than being combined into the bare images
                    // folder path.
                    return string.IsNullOrEmpty(imageFilePath)
                        ? string.Empty
                        : _imagesFolderPath.Combine(imageFilePath).PathAsString;

                case FieldType.Date:
                    return row.GetDateTimeValue(field.Name);
                case FieldType.Double:
                    return row.GetDoubleValue(field.Name);
                default:
                    return strValue;
            }
        }

        protected async Task<IEnumerable<string>> GetExpectedColumnNamesAsync()
        {
            IEnumerable<Field> fields = await _schemaFileReader.GetFieldsAsync();
            // Example: schema fields Title and Price give Id, LastModificationDate, Title, Price,
            // with the two fixed columns always first.
            return new[] { IdColumn, LastmodificationdateColumn }.Concat(fields.Select(f => f.Name));
        }
    }
}
