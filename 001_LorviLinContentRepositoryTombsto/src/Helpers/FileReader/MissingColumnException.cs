/*
 * Exception carrying the name of an expected column that is absent; it passes no message to the
 * base.
 */
using System;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    public class MissingColumnException : Exception
    {
        public string ColumnName { get; }

        public MissingColumnException(string columnName)
        {
            ColumnName = columnName;
        }
    }
}
