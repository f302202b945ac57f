using LorviLin.Common.Exceptions;

namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Names that both a local folder and an online library (SharePoint) accept: the name is
    /// checked by the file system rules first, then by the online ones.
    /// </summary>
    public class LocalOrOnlineNameValidator : INameValidator
    {
        private readonly INameValidator[] _validators = { new FileSystemNameValidator(), new SharePointNameValidator() };

        public ValidationResult Validate(string name)
        {
            ValidationResult result = null;
            foreach (var validator in _validators)
            {
                result = validator.Validate(name);
                if (!result.IsValid)
                {
                    return result;
                }
            }
            return result;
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
