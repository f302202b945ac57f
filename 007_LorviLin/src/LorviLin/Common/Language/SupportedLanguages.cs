namespace LorviLin.Common.Language
{
    /// <summary>
    /// Known and LorviLin-Coded languages
    /// </summary>
    public enum SupportedLanguages
    {
        /// <summary>
        /// French
        /// </summary>
        French = 0,

        /// <summary>
        /// English
        /// </summary>
        English
    }
}
