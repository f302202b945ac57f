/*
 * Sign tests and rounding of doubles to their two leading digits: each public rounding method
 * rounds the magnitude in a private helper and puts the sign back, exact multiples come back
 * unchanged, and values from 1 up to below 10 round up to 10 and down to 0.
 */
namespace LorviLin.Common.Extensions
{
    using System;

    public static class DoubleExtensions
    {
        /// <summary>
        /// Zero on either side gives false, as the product is then 0.
        /// </summary>
        public static bool HasSameSignAs(this double a, double b) =>
            a * b > 0;

        public static bool IsPositive(this double a) =>
            a > 0;

        /// <summary>
        /// Negatives round by magnitude, so -1234 becomes -1300, away from zero.
        /// </summary>
        public static double RoundUpWithTwoLeftmostDigits(this double value) =>
            IsPositive(value)
                ? value.RoundUpPositiveWithLeftMostDigits()
                : -Math.Abs(value).RoundUpPositiveWithLeftMostDigits();

        private static double RoundUpPositiveWithLeftMostDigits(this double value)
        {
            if (value == 0)
            {
                return 0;
            }

            // order is the leading digit's power of ten: 1234 gives 3, 47 gives 1.
            var order = (int)(Math.Floor(Math.Log10(value)));

            if (order == 0)
            {
                return 10;
            }

            var leftmostDigit = Math.Floor(value / Math.Pow(10, order));
            var remainder = value - leftmostDigit * Math.Pow(10, order);

            if (remainder == 0)
            {
                return value;
            }

            // For 1234: leading digit 1, remainder 234, next digit 2 + 1 = 3, giving 1300; 1950
            // gives 1000 + 10 * 100 = 2000.
            var nextLeftmostDigit = Math.Floor(remainder / Math.Pow(10, order - 1)) + 1;

            // Two-digit values go to the next multiple of ten: 47 gives 50.
            if (order == 1)
            {
                return (leftmostDigit + 1) * Math.Pow(10, order);
            }

            return leftmostDigit * Math.Pow(10, order) + nextLeftmostDigit * Math.Pow(10, order - 1);
        }

        public static double RoundDownWithTwoLeftmostDigits(this double value) =>
            IsPositive(value)
                ? value.RoundDownPositiveWithLeftmostDigits()
                : -Math.Abs(value).RoundDownPositiveWithLeftmostDigits();

        private static double RoundDownPositiveWithLeftmostDigits(this double value)
        {
            if (value == 0)
            {
                return 0;
            }

            var order = (int)(Math.Floor(Math.Log10(value)));

            if (order == 0)
            {
                return 0;
            }

            var leftmostDigit = Math.Floor(value / Math.Pow(10, order));
            var remainder = value - leftmostDigit * Math.Pow(10, order);

            if (remainder == 0)
            {
                return value;
            }

            var nextLeftmostDigit = Math.Floor(remainder / Math.Pow(10, order - 1));

            // Here 47 gives 40, while 1234 reaches the last line and gives 1200.
            if (order == 1)
            {
                return leftmostDigit * Math.Pow(10, order);
            }

            return leftmostDigit * Math.Pow(10, order) + nextLeftmostDigit * Math.Pow(10, order - 1);
        }
    }
}
