namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Name validator provider depending on the type of the repository
    /// </summary>
    public interface INameValidatorProvider
    {
        /// <summary>
        /// Gets the appropriate name validator for the current folder
        /// </summary>
        /// <returns></returns>
        INameValidator GetNameValidator();
    }
}
