/*
 * Outcomes of checking a file or folder name; zero means the name is acceptable.
 */
namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Name validities
    /// </summary>
    public enum NameValidity
    {
        Valid = 0,
        Empty = 1,
        IsReservedName = 2,
        EndsWithFullStop = 3,
        ContainsInvalidCharacters = 4
    }
}
