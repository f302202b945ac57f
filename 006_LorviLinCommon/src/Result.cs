/*
 * Holds either a value or an error, set by one of two protected constructors for subclasses.
 * HasValue reports which one. Implicit conversion to TValue returns the stored value, which is
 * default(TValue) for an error result.
 */
using LorviLin.Common.Language;

namespace LorviLin.Common
{
    public class Result<TValue, TError>
    {
        private readonly TValue _value;
        public readonly TError Error;

        private readonly bool _hasError;

        public bool HasValue => !_hasError;

        protected Result(TValue value)
        {
            _value = value;
            _hasError = false;
        }

        protected Result(TError error)
        {
            Error = error;
            _hasError = true;
        }

        public static implicit operator TValue(Result<TValue, TError> result)
        {
            return result._value;
        }
    }
}
