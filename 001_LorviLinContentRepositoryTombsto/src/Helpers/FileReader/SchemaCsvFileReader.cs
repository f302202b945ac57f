/*
 * Reads a schema from a CSV file, mapping its header row onto Field properties with CsvHelper
 * under the invariant culture.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CsvHelper;
using LorviLin.Common.FileOrFolder;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader 
{
    internal class SchemaCsvFileReader : SchemaFileReaderBase
    {
        public SchemaCsvFileReader(IFile schemaFile) : base(schemaFile)
        { }

        protected override Task<List<Field>> ReadSchemaAsync()
        {
            try
            {
                using (Stream stream = SchemaFile.GetFileContent())
                using (StreamReader tr = new StreamReader(stream))
                using (CsvReader cr = CreateCsvReader(tr))
                    return Task.FromResult(cr.GetRecords<Field>().ToList());
            }
            catch (Exception e)
            {
                // Any failure, from opening the file to converting a value, becomes a
                // ContentProviderException carrying only the file name and the original message.
                throw new ContentProviderException($"Exception while reading schema csv file {SchemaFile.FullName}: {e.Message}");
            }
        }

        private static CsvReader CreateCsvReader(TextReader tr)
        {
            // Setting MissingFieldFound to null lets rows that lack a column load with that
            // property left at its default.
            return new CsvReader(tr, new CsvHelper.Configuration.CsvConfiguration(CultureInfo.InvariantCulture) { MissingFieldFound = null });

        }
    }
}
