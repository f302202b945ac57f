using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using LorviLin.Common.Helpers;
using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.Common.Extensions
{
    public static class StringsExtensions
    {
        public static bool ContainsWithStringComparison(this string text, string value, StringComparison comparison)
        {
            return text?.IndexOf(value, comparison) >= 0;
        }

        /// <summary>
        /// Whether either text contains the other.
        /// </summary>
        public static bool ContainsOrIsContainedWithStringComparison(this string text, string other, StringComparison comparison)
        {
            return text.ContainsWithStringComparison(other, comparison) || other.ContainsWithStringComparison(text, comparison);
        }

        /// <summary>
        /// Without the spaces, tabs and line breaks at either end.
        /// </summary>
        public static string TrimSpacesAndNewLines(this string text)
        {
            return text?.Trim(' ', '\t', '\r', '\n', '\v', '\u00A0');
        }

        /// <summary>
        /// The first two words of the text, cut to maxLength characters.
        /// </summary>
        public static string GetFirstTwoWordsOrLess(this string text, int maxLength)
        {
            var words = text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Take(2);
            var result = string.Join(" ", words);
            return result.Length > maxLength ? result.Substring(0, maxLength) : result;
        }

        /// <summary>
        /// The last two words of the text, keeping its last maxLength characters.
        /// </summary>
        public static string GetLastTwoWordsOrLess(this string text, int maxLength)
        {
            var words = text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).AsEnumerable().Reverse().Take(2).Reverse();
            var result = string.Join(" ", words);
            return result.Length > maxLength ? result.Substring(result.Length - maxLength) : result;
        }

        /// <summary>
        /// The text for searching and sorting: lower case, without accents, trimmed ("Éléphant " gives "elephant").
        /// </summary>
        public static string GetNormalizedString(this string text)
        {
            if (text == null)
            {
                return null;
            }
            var withoutAccents = text.Normalize(NormalizationForm.FormD)
                .Where(c => CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark);
            return new string(withoutAccents.ToArray()).Normalize(NormalizationForm.FormC).ToLowerInvariant().Trim();
        }

        /// <summary>
        /// The text as a UTF-8 stream, read from its start.
        /// </summary>
        public static Stream ToStream(this string text)
        {
            return new MemoryStream(Encoding.UTF8.GetBytes(text ?? string.Empty));
        }

        public static bool IsOnlinePath(this string path)
        {
            return PathHelper.IsOnlinePath(path);
        }

        public static bool IsValidDomain(this string text)
        {
            return PathHelper.IsValidDomain(text);
        }

        public static INameValidator GetNameValidator(this string path)
        {
            return path.ToStructuredPath().GetNameValidator();
        }
    }
}
