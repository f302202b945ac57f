namespace LorviLin.Common
{
    /// <summary>
    /// Values shared by the suite: the language codes of the message catalogues and file extensions.
    /// </summary>
    public static class Constants
    {
        public static class Wording
        {
            public const string EnglishLanguage = "en";
            public const string FrenchLanguage = "fr";
        }

        public static class ExtensionWithoutDot
        {
            public const string Log = "log";
        }
    }
}
