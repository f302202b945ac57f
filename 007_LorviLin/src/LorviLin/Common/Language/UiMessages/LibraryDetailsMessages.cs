/*
 * Holds the single "no results" text in English or French, picked by the language code given to
 * the constructor, and throws ArgumentException for any other code, null included.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class LibraryDetailsMessages
    {
        /// <summary>
        /// Readonly, so it is set once in the constructor and fixed afterwards.
        /// </summary>
        public readonly string NoResult;

        public LibraryDetailsMessages(string language)
        {
            switch (language)
            {
                case "en":
                    NoResult = "No Results.";
                    break;
                case "fr":
                    NoResult = "Pas de résultat.";
                    break;
                default:
                    // A null code is reported as "null" in the exception message.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
