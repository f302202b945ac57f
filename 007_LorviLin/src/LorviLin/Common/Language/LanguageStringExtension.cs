/*
 * Maps a SupportedLanguages value to its two-letter code, the form that the SetTranslations
 * methods match on.
 */
using System.ComponentModel;

namespace LorviLin.Common.Language
{
    public static class LanguageStringExtension
    {


        public static string ToLanguageString(this SupportedLanguages value)
        {
            switch (value)
            {
                case SupportedLanguages.French:
                    return "fr";
                case SupportedLanguages.English:
                    return "en";
                default:
                    // Any value other than French or English, such as an undefined integer cast to
                    // the enum, throws instead of returning a code.
                    throw new InvalidEnumArgumentException(nameof(value), (int) value, typeof(SupportedLanguages));
            }
        }

        public static string ToShortLanguageCode(this SupportedLanguages value)
        {
            switch (value)
            {
                case SupportedLanguages.French:
                    return "fr";
                case SupportedLanguages.English:
                    return "en";
                default:
                    // Returns the same codes as ToLanguageString for both languages.
                    throw new InvalidEnumArgumentException(nameof(value), (int) value, typeof(SupportedLanguages));
            }
        }

    }
}
