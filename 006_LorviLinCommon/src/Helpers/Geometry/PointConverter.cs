/*
 * Converts lengths between typographic points and either centimetres or inches. `IsMetric` from
 * `RegionInfoHelper` decides which unit the caller's values are in, at each call.
 */
namespace LorviLin.Common.Helpers.Geometry
{
    using static RegionInfoHelper;

    public static class PointConverter
    {
        /// <summary>
        /// 72 points per inch divided by 2.54 cm per inch gives about 28.3465 points per
        /// centimetre.
        /// </summary>
        private const double PointsPerCentimeter = 28.34644;

        private const double PointsPerInch = 72.0f;

        /// <summary>
        /// For example, 2.54 becomes about 72 points when the region is metric and 182.88 points
        /// otherwise.
        /// </summary>
        public static double FromCentimetersOrInchesToPoints(this double value)
        {
            return IsMetric() ? CentimetersToPoints(value) : InchesToPoints(value);
        }

        public static double FromPointsToCentimetersOrInches(this double value)
        {
            return IsMetric() ? PointToCentimeters(value) : PointToInches(value);
        }

        private static double PointToInches(this double point)
        {
            return point / PointsPerInch;
        }

        private static double PointToCentimeters(this double point)
        {
            return point / PointsPerCentimeter;
        }

        private static double InchesToPoints(this double inches)
        {
            return inches * PointsPerInch;
        }

        private static double CentimetersToPoints(this double value)
        {
            return value * PointsPerCentimeter;
        }
    }
}
