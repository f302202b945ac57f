using System;
using System.Data.SQLite;
using System.Globalization;
using System.Text;

namespace LorviLin.SQLiteWrapper
{
    /// <summary>
    /// SQLite runs "X REGEXP Y" as REGEXP(Y, X), so args[0] is the right-hand pattern and args[1]
    /// the column text. The match is a plain substring test, not a regular expression.
    /// </summary>
    [SQLiteFunction(Name = "REGEXP", Arguments = 2, FuncType = FunctionType.Scalar)]
    public class NormalizeComparisonSQLiteFunction : SQLiteFunction
    {
        public const string FunctionName = "REGEXP";

        /// <summary>
        /// Check if pattern is included in text after common diacritics are removed.
        /// </summary>
        /// <param name="args"></param>
        /// <returns></returns>
        public override object Invoke(object[] args)
        {
            // A NULL on either side never matches.
            if (args[0] == null || args[1] == null)
            {
                return false;
            }

            var pattern = RemoveDiacritics(Convert.ToString(args[0]));
            var text = RemoveDiacritics(Convert.ToString(args[1]));

            return text.Contains(pattern);
        }

        /// <summary>
        /// Lower case, replace single quotes using apostrophe with official reversed comma and remove diacritics
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        private static string RemoveDiacritics(string text)
        {
            // FormD splits "é" into "e" plus a nonspacing mark, which the loop drops, so "Éte’"
            // becomes "ete'".
            var result = text.ToLower().Replace("’", "'").Normalize(NormalizationForm.FormD);

            var builder = new StringBuilder();

            foreach (var character in result)
            {
                var unicodeCategory = CharUnicodeInfo.GetUnicodeCategory(character);
                if (unicodeCategory != UnicodeCategory.NonSpacingMark)
                {
                    builder.Append(character);
                }
            }

            // Recomposes whatever combined characters remain after the marks are dropped.
            return builder.ToString().Normalize(NormalizationForm.FormC);
        }
    }
}
