/*
 * Works out the UI culture once, when the type is first initialized, and keeps it in a static
 * read-only field. RetrieveCulture tries RegistryLocations.Culture, then
 * RegistryLocations.Language, and otherwise falls back to English. Setting LorviLinUICulture only
 * stores the new culture name. The getter and IsInFrench keep reporting the culture read at
 * start-up.
 */
using System.Globalization;
using LorviLin.Common.Config;

namespace LorviLin.Common.Language
{
    /// <summary>
    /// Language Manager to manage the Culture info facade
    /// </summary>
    public class LangManager
    {
        /// <summary>
        /// The private constructor stops anyone creating an instance, because every member is
        /// static.
        /// </summary>
        private LangManager()
        {
        }

        /// <summary>
        /// Check if language is in French with the correct culture and UI
        /// </summary>
        public static bool IsInFrench
        {
            get
            {
                // The result depends on the cached culture, not on the value last set. It is true
                // only when the culture name exactly equals the French language string.
                return LorviLinUICulture.Name == SupportedLanguages.French.ToLanguageString();
            }
        }

        /// <summary>
        /// Filled once by RetrieveCulture when the type is initialized, and never reassigned.
        /// </summary>
        private static readonly CultureInfo CurrentCulture = RetrieveCulture();

        /// <summary>
        /// Get or set the UI culture
        /// </summary>
        public static CultureInfo LorviLinUICulture
        {
            get
            {
                return CurrentCulture;
            }
            set
            {
                // Only stores the name; CurrentCulture is not updated, so the getter keeps
                // returning the start-up culture. A null value throws on value.Name.
                RegistryLocations.Culture = value.Name;
            }
        }

        private static CultureInfo RetrieveCulture()
        {
            try
            {
                var culture = RegistryLocations.Culture;

                // An empty or missing culture setting falls through to the language setting. If
                // both are empty, the result is English.
                if (string.IsNullOrEmpty(culture))
                {
                    culture = RegistryLocations.Language;
                }
                if (string.IsNullOrEmpty(culture))
                {
                    return new CultureInfo("en");
                }

                // An unknown name throws CultureNotFoundException, which the catch below turns
                // into English.
                var cultureInfo = new CultureInfo(culture);
                if (cultureInfo.IsSupported())
                {
                    return cultureInfo;
                }

                // Example: a stored "fr-CA" that IsSupported rejects has the parent "fr", so plain
                // French is returned.
                if (Equals(cultureInfo.Parent, new CultureInfo("fr")))
                {
                    return new CultureInfo("fr");
                }

                if (Equals(cultureInfo.Parent, new CultureInfo("en")))
                {
                    return new CultureInfo("en");
                }

                // A culture whose parent is neither French nor English, for example "de-DE", falls
                // back to English.
                return new CultureInfo("en");
            }
            catch
            {
                // Any failure, whether in reading the stored settings or in building the culture,
                // gives English, so this method never throws.
                return new CultureInfo("en");
            }
        }
    }
}
