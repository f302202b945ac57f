/*
 * Compares floats by their relative difference, switching to an absolute test near zero.
 */
namespace LorviLin.Common.Extensions
{
    using System;

    public static class FloatExtensions
    {
        private const float DefaultTolerance = 1.0E-05f;
        private const float MinNormal = 1.1754944E-38f;

        public static bool AlmostEquals(this float f1, float f2, float tolerance = DefaultTolerance)
        {
            var f1Abs = Math.Abs(f1);
            var f2Abs = Math.Abs(f2);
            var diffAbs = Math.Abs(f1 - f2);

            if (f1 == f2)
            {
                return true;
            }

            // Near zero the bound becomes tolerance * MinNormal: 0 and 1E-44f pass, as 1E-44 is
            // below about 1.2E-43.
            if (f1 == 0.0f || f2 == 0.0f || diffAbs < MinNormal)
            {
                return diffAbs < (tolerance * MinNormal);
            }

            // Example: 1f and 1.00001f give roughly 1E-5 / 2 = 5E-6, under the default 1E-5.
            var denominatorAbs = Math.Min(f1Abs + f2Abs, float.MaxValue);
            return diffAbs / denominatorAbs < tolerance;
        }
    }
}
