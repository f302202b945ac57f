/*
 * Base for schema readers: subclasses implement ReadSchemaAsync, and the base hands it to an
 * AsyncLazyWithoutExceptionCaching that GetFieldsAsync awaits.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.Common.FileOrFolder;
using LorviLin.Common.Helpers;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal abstract class SchemaFileReaderBase : ISchemaFileReader
    {
        /// <summary>
        /// Exposed to subclasses so they can open the file and name it in error messages.
        /// </summary>
        protected readonly IFile SchemaFile;
        private readonly AsyncLazyWithoutExceptionCaching<List<Field>> _fields;

        protected SchemaFileReaderBase(IFile schemaFile)
        {
            SchemaFile = schemaFile;
            _fields = AsyncLazyWithoutExceptionCaching<List<Field>>.OnThreadPool(ReadSchemaAsync);
        }

        protected abstract Task<List<Field>> ReadSchemaAsync();

        public virtual async Task<List<Field>> GetFieldsAsync()
        {
            return await _fields.ValueAsync();
        }
    }
}
