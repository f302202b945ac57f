/*
 * Immutable pair of the search results read from a data file and the count of rows that could not
 * be turned into results.
 */
using System.Collections.Generic;
using LorviLin.ContentRepository.Tombstone.Connectors;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    internal readonly struct FileResults
    {
        public FileResults(List<SearchResult<byte[]>> results = default, long invalidRowCount = 0L)
        {
            // A null or omitted list becomes an empty one; default(FileResults) skips this
            // constructor and leaves Results null.
            Results = results ?? new List<SearchResult<byte[]>>();
            InvalidRowCount = invalidRowCount;
        }

        public List<SearchResult<byte[]>> Results { get; }
        public long InvalidRowCount { get; }
    }
}
