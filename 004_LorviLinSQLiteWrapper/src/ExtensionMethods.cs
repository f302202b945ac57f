using System;
using System.ComponentModel;

namespace LorviLin.SQLiteWrapper
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// Convert ColumnType to corresponding SQLite type name
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string ToSQLString(this ColumnType value)
        {
            switch (value)
            {
                case ColumnType.Text:
                    return "TEXT";
                case ColumnType.Boolean:
                    return "BOOLEAN";
                case ColumnType.Double:
                    return "DOUBLE";
                case ColumnType.Date:
                    return "DATE";
                case ColumnType.Blob:
                    return "BLOB";
                case ColumnType.Integer:
                    return "INTEGER";
                case ColumnType.Real:
                    return "REAL";
                case ColumnType.Guid:
                    return "GUID";
                case ColumnType.Long:
                    return "LONG";
                case ColumnType.MultiValuesText:
                    return "MULTIVALUESTEXT";
                case ColumnType.DateTime:
                    return "DATETIME";
                case ColumnType.IntegerOrText:
                    // Integer affinity keeps text that is not a number as text, and the column
                    // reads back as text.
                    return "INTEGERORTEXT";
                case ColumnType.IntegerOrInfinity:
                    return "INTEGER";
                case ColumnType.IntegerID:
                    // SQLite assigns this key itself, and AUTOINCREMENT keeps it from reusing the
                    // ids of deleted rows.
                    return "INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT";
                case ColumnType.TextID:
                    // Text keys get no generated value, so every insert must supply one.
                    return "TEXT NOT NULL PRIMARY KEY";
                default:
                    // An unmapped value throws rather than producing a column with no type.
                    throw new InvalidEnumArgumentException(value.ToString());
            }
        }

        /// <summary>
        /// Convert format enum type to corresponding SQLite type name
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string ToFormatString(this DynamicFormatType value)
        {
            switch (value)
            {
                case DynamicFormatType.Path:
                    return "PATH";
                case DynamicFormatType.Image:
                    return "IMAGE";
                default:
                    // An unnamed format throws.
                    throw new InvalidEnumArgumentException(value.ToString());
            }
        }
    }
}
