using System;

namespace LorviLin.Common.Helpers
{
    public static class DoubleHelper
    {
        public static bool AreEqualWithinTolerance(double first, double second, double tolerance)
        {
            return Math.Abs(first - second) <= tolerance;
        }
    }
}
