/*
 * Exception naming the column whose value could not be read; one constructor copies only a caught
 * exception's message, the other takes the message directly.
 */
using System;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    public class InvalidColumnValueException : Exception
    {
        public string ColumnName { get; }

        public InvalidColumnValueException(string columnName, Exception ex) : base(ex.Message)
        {
            ColumnName = columnName;
        }

        public InvalidColumnValueException(string columnName, string message) : base(message)
        {
            ColumnName = columnName;
        }
    }
}
