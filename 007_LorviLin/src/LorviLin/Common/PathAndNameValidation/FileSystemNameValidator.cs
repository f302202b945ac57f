using System.Linq;

namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Names Windows accepts for a file or folder.
    /// </summary>
    public class FileSystemNameValidator : NameValidatorBase
    {
        private static readonly char[] WindowsInvalidCharacters = { '<', '>', ':', '"', '/', '\\', '|', '?', '*' };
        private static readonly char[] ExcelInvalidCharacters = WindowsInvalidCharacters.Concat(new[] { '[', ']' }).ToArray();

        private static readonly string[] WindowsReservedNames =
        {
            "CON", "PRN", "AUX", "NUL",
            "COM1", "COM2", "COM3", "COM4", "COM5", "COM6", "COM7", "COM8", "COM9",
            "LPT1", "LPT2", "LPT3", "LPT4", "LPT5", "LPT6", "LPT7", "LPT8", "LPT9"
        };

        private readonly char[] _invalidCharacters;

        public FileSystemNameValidator() : this(WindowsInvalidCharacters)
        {
        }

        private FileSystemNameValidator(char[] invalidCharacters)
        {
            _invalidCharacters = invalidCharacters;
        }

        protected override char[] InvalidCharacters => _invalidCharacters;
        protected override string[] ReservedNames => WindowsReservedNames;

        /// <summary>
        /// Excel also refuses square brackets in a workbook's name.
        /// </summary>
        public ValidationResult ValidateForExcelInvalidCharacters(string name)
        {
            return new FileSystemNameValidator(ExcelInvalidCharacters).Validate(name);
        }
    }
}
