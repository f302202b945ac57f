namespace LorviLin.Common.Language
{
    /// <summary>
    /// Known and LorviLin-Coded languages
    /// </summary>
    internal enum SupportedLanguages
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
