using System;
using System.Linq;

namespace LorviLin.Common.Extensions
{
    /// <summary>
    /// Extensions for <see cref="string"/> used to search and to clean names.
    /// </summary>
    public static class StringSearchExtensions
    {
        /// <summary>
        /// The normalized words of the text, split on white space: " Éléphant  Rose" gives
        /// ["elephant", "rose"].
        /// </summary>
        public static string[] GetNormalizedWords(this string text)
        {
            return text.GetNormalizedString()
                .Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        /// Replaces each of the characters with the replacement: "A/B" with "/" and "" gives "AB".
        /// </summary>
        public static string ReplaceAll(this string text, char[] characters, string replacement)
        {
            return characters.Aggregate(text, (result, character) => result.Replace(character.ToString(), replacement));
        }
    }
}
