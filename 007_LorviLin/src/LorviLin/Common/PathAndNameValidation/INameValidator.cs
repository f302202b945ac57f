namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Node name validator - should be able to detect if the name is allowed or not
    /// </summary>
    public interface INameValidator
    {
        /// <summary>
        /// Throws an exception if the specified name is invalid.
        /// </summary>
        /// <param name="name">The name to validate.</param>
        void ThrowIfInvalid(string name);

        /// <summary>
        /// Validates using the current path name validator
        /// </summary>
        /// <param name="name">Name of the folder or file to validate</param>
        /// <param name="fileError">An error message if one occured with the name</param>
        /// <returns></returns>
        bool Validate(string name, out string fileError);

        /// <summary>
        /// Validate the specific validator
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        ValidationResult Validate(string name);
    }
}
