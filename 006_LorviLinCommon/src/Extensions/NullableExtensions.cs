namespace LorviLin.Common.Extensions
{
    public static class NullableExtensions
    {
        /// <summary>
        /// The value, or defaultValue when there is none.
        /// </summary>
        public static T IsNullOr<T>(this T? value, T defaultValue) where T : struct =>
            value ?? defaultValue;
    }
}
