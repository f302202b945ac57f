using System;
using System.Linq;
using LorviLin.Common.Exceptions;

namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Checks a file or folder name, in this order: not empty, no forbidden character, no trailing
    /// full stop, not a reserved name (compared without case, with or without extension).
    /// </summary>
    public abstract class NameValidatorBase : INameValidator
    {
        protected abstract char[] InvalidCharacters { get; }
        protected abstract string[] ReservedNames { get; }

        public ValidationResult Validate(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
            {
                return new ValidationResult(NameValidity.Empty);
            }
            var invalidCharacters = InvalidCharacters.Where(name.Contains).ToList();
            if (invalidCharacters.Any() || name.Any(char.IsControl))
            {
                return new ValidationResult(NameValidity.ContainsInvalidCharacters, InvalidCharacters);
            }
            if (name.EndsWith("."))
            {
                return new ValidationResult(NameValidity.EndsWithFullStop);
            }
            var nameWithoutExtension = name.Split('.')[0];
            if (ReservedNames.Any(reserved => string.Equals(reserved, name, StringComparison.OrdinalIgnoreCase)
                                              || string.Equals(reserved, nameWithoutExtension, StringComparison.OrdinalIgnoreCase)))
            {
                return new ValidationResult(NameValidity.IsReservedName);
            }
            return new ValidationResult(NameValidity.Valid);
        }

        public bool Validate(string name, out string fileError)
        {
            var result = Validate(name);
            fileError = result.IsValid ? null : result.BuildErrorMessage();
            return result.IsValid;
        }

        public void ThrowIfInvalid(string name)
        {
            var result = Validate(name);
            if (!result.IsValid)
            {
                throw new ErrorMessageException(result.BuildErrorMessage());
            }
        }
    }
}
