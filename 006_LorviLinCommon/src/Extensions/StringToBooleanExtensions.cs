namespace LorviLin.Common.Extensions
{
    /// <summary>
    /// Extensions for <see cref="string"/> values stored as text, such as tags.
    /// </summary>
    public static class StringToBooleanExtensions
    {
        /// <summary>
        /// True for the text "True" (any case, spaces aside); false for anything else, empty or null included.
        /// </summary>
        public static bool ToBoolean(this string text)
        {
            return bool.TryParse(text?.Trim(), out var result) && result;
        }
    }
}
