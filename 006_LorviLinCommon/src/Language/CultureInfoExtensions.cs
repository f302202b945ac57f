using System.Globalization;

namespace LorviLin.Common.Language
{
    public static class CultureInfoExtensions
    {
        /// <summary>
        /// Whether the suite has texts in this culture's language.
        /// </summary>
        public static bool IsSupported(this CultureInfo cultureInfo)
        {
            var language = cultureInfo.TwoLetterISOLanguageName;
            return language == Constants.Wording.EnglishLanguage || language == Constants.Wording.FrenchLanguage;
        }
    }
}
