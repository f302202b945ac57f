namespace LorviLin.Common.PathAndNameValidation
{
    /// <summary>
    /// Names a SharePoint document library accepts for a file or folder.
    /// </summary>
    public class SharePointNameValidator : NameValidatorBase
    {
        private static readonly char[] SharePointInvalidCharacters = { '"', '*', ':', '<', '>', '?', '/', '\\', '|', '#', '%' };

        private static readonly string[] SharePointReservedNames =
        {
            ".lock", "CON", "PRN", "AUX", "NUL",
            "COM0", "COM1", "COM2", "COM3", "COM4", "COM5", "COM6", "COM7", "COM8", "COM9",
            "LPT0", "LPT1", "LPT2", "LPT3", "LPT4", "LPT5", "LPT6", "LPT7", "LPT8", "LPT9",
            "_vti_", "desktop.ini"
        };

        protected override char[] InvalidCharacters => SharePointInvalidCharacters;
        protected override string[] ReservedNames => SharePointReservedNames;
    }
}
