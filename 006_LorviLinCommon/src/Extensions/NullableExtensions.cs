namespace LorviLin.Common.Extensions
{
    public static class NullableExtensions
    {
        /// <summary>
        /// The value, or defaultValue when there is none.
        /// </summary>
        public static T IsNullOr<T>(this T? value, T defaultValue) where T : struct =>
            value ?? defaultValue;

        /// <summary>
        /// True only when there is a value and it equals expected; no value is never a match.
        /// </summary>
        public static bool Is<T>(this T? value, T expected) where T : struct =>
            value.HasValue && value.Value.Equals(expected);
    }
}
