/*
 * Cuts a string to at most length characters; null and strings already short enough are returned
 * as they are.
 */
namespace LorviLin.Common.Extensions
{
    public static class StringExtensionsForEngineAndManager
    {
        public static string Truncate(this string text, int length)
        {
            if (text is null)
            {
                return null;
            }

            return text.Length <= length ? text : text.Substring(0, length);
        }
    }
}
