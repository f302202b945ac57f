namespace LorviLin.Common.Extensions
{
    public static class NullableExtension
    {
        /// <summary>
        /// True when the value is there and equals expected; no value is never equal.
        /// </summary>
        public static bool Is<T>(this T? value, T expected) where T : struct =>
            value.HasValue && value.Value.Equals(expected);
    }
}
