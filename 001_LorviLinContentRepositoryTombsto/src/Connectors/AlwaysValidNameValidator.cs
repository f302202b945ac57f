using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// For sources whose items are not files or folders: every name is allowed.
    /// </summary>
    internal class AlwaysValidNameValidator : INameValidator
    {
        public void ThrowIfInvalid(string name)
        {
        }

        public bool Validate(string name, out string fileError)
        {
            fileError = null;
            return true;
        }

        public ValidationResult Validate(string name)
        {
            return new ValidationResult(NameValidity.Valid);
        }
    }
}
