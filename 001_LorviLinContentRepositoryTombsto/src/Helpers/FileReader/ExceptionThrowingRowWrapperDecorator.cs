/*
 * Wraps another IRowWrapper and turns any exception from one of its typed reads into an
 * InvalidColumnValueException carrying the column name, so callers can report which column of a
 * row was bad. All four getters use the same try/catch shape and pass successful values through
 * unchanged.
 */
using System;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    public class ExceptionThrowingRowWrapperDecorator : IRowWrapper
    {
        private readonly IRowWrapper _rowWrapper;

        public ExceptionThrowingRowWrapperDecorator(IRowWrapper rowWrapper)
        {
            _rowWrapper = rowWrapper;
        }

        public bool GetBoolValue(string fieldName)
        {
            try
            {
                return _rowWrapper.GetBoolValue(fieldName);
            }
            catch (Exception ex)
            {
                // Only the caught exception's message is kept; it is not attached as
                // InnerException, so its type and stack trace do not reach the caller.
                throw new InvalidColumnValueException(fieldName, ex);
            }
        }

        public string GetStringValue(string fieldName)
        {
            try
            {
                return _rowWrapper.GetStringValue(fieldName);
            }
            catch (Exception ex)
            {
                throw new InvalidColumnValueException(fieldName, ex);
            }
        }

        public DateTime GetDateTimeValue(string fieldName)
        {
            try
            {
                return _rowWrapper.GetDateTimeValue(fieldName);
            }
            catch (Exception ex)
            {
                throw new InvalidColumnValueException(fieldName, ex);
            }
        }

        public double GetDoubleValue(string fieldName)
        {
            try
            {
                return _rowWrapper.GetDoubleValue(fieldName);
            }
            catch (Exception ex)
            {
                throw new InvalidColumnValueException(fieldName, ex);
            }
        }
    }
}
