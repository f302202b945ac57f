using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Language;

namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// The outcome of a name check: its NameValidity and, for forbidden characters, the list of them.
    /// </summary>
    public class ValidationResult
    {
        public NameValidity Validity { get; }
        public IReadOnlyList<char> InvalidCharacters { get; }

        public ValidationResult(NameValidity validity, IEnumerable<char> invalidCharacters = null)
        {
            Validity = validity;
            InvalidCharacters = (invalidCharacters ?? Enumerable.Empty<char>()).ToList();
        }

        public bool IsValid => Validity == NameValidity.Valid;

        /// <summary>
        /// The user's message for this result, in the current language; empty for a valid name.
        /// </summary>
        public string BuildErrorMessage()
        {
            var messages = Messages.Instance.Common.PathAndFileNameValidation;
            switch (Validity)
            {
                case NameValidity.Empty:
                    return messages.NameMustContainText;
                case NameValidity.IsReservedName:
                    return messages.NameMustNotBeReserved;
                case NameValidity.EndsWithFullStop:
                    return messages.NameMustNotEndWithFullStop;
                case NameValidity.ContainsInvalidCharacters:
                    return messages.NameMustNotContainInvalidCharacters + string.Join(" ", InvalidCharacters);
                default:
                    return string.Empty;
            }
        }
    }
}
