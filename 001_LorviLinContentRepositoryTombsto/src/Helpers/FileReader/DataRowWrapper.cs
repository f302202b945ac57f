/*
 * Reads typed values out of one DataRow by column name, using a shared name-to-index map so
 * callers never handle positions. Every getter goes through GetCellValue, which turns an unknown
 * column name into MissingColumnException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader 
{
    public class DataRowWrapper : IRowWrapper
    {
        private readonly DataRow _row;
        private const NumberStyles NumberStyle = NumberStyles.Float;
        private readonly IDictionary<string, int> _columnNameToIndex;

        public DataRowWrapper(DataRow row, IDictionary<string, int> columnNameToIndex)
        {
            _row = row;
            _columnNameToIndex = columnNameToIndex;
        }

        public bool GetBoolValue(string fieldName)
        {
            // Uses Convert, so text such as "True" parses, while an empty cell, which DataRow
            // holds as DBNull, throws.
            return Convert.ToBoolean(GetCellValue(fieldName));
        }

        public string GetStringValue(string fieldName)
        {
            return Convert.ToString(GetCellValue(fieldName));
        }

        public DateTime GetDateTimeValue(string fieldName)
        {
            var cellValue = GetCellValue(fieldName);
            if (cellValue is DateTime dateTimeValue)
            {
                return dateTimeValue;
            }
            // Cells that are not already DateTime are tried as numbers first, so numeric cells and
            // numeric text are always read as OLE Automation dates. Only non-numeric text reaches
            // the culture-invariant date parse.
            var stringValue = Convert.ToString(GetCellValue(fieldName), CultureInfo.InvariantCulture);
            if (double.TryParse(stringValue, NumberStyle, CultureInfo.InvariantCulture, out var doubleValue))
            {
                if (!IsValidOADateNumber(doubleValue))
                {
                    throw new InvalidColumnValueException(fieldName, "Number is not a valid OADateNumber");
                }

                return DateTime.FromOADate(doubleValue);

            }
            if (DateTime.TryParse(stringValue, CultureInfo.InvariantCulture, DateTimeStyles.None, out var result))
            {
                return result;
            }

            throw new InvalidColumnValueException(fieldName, $"Value {stringValue} is not a valid {nameof(DateTime)} nor OADateNumber");
        }

        private static bool IsValidOADateNumber(double d)
        {
            // These are the bounds DateTime.FromOADate accepts, so a number such as 3000000 is
            // rejected here with a column-specific message instead.
            return -657435.0 <= d && d < 2958466.0;
        }

        public double GetDoubleValue(string fieldName)
        {
            return Convert.ToDouble(GetCellValue(fieldName));
        }

        private object GetCellValue(string fieldName)
        {
            try
            {
                var cellIndex = _columnNameToIndex[fieldName];
                return _row[cellIndex];
            }
            catch (KeyNotFoundException)
            {
                throw new MissingColumnException(fieldName);
            }
        }
    }
}
