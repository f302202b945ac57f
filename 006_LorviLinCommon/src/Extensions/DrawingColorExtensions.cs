using System;
using System.Windows.Media;

namespace LorviLin.Common.Extensions
{
    /// <summary>
    /// Extensions for <see cref="System.Drawing.Color"/>, the colours read from Office.
    /// </summary>
    public static class DrawingColorExtensions
    {
        private const int DefaultTolerance = 1;

        public static SolidColorBrush ToSolidColorBrush(this System.Drawing.Color color)
        {
            return new SolidColorBrush(Color.FromArgb(color.A, color.R, color.G, color.B));
        }

        /// <summary>
        /// True when no channel differs by more than the tolerance: Office rounds colours it
        /// converts, so (10, 20, 30) and (11, 20, 29) are taken as the same colour.
        /// </summary>
        public static bool AlmostEquals(this System.Drawing.Color color, System.Drawing.Color other, int tolerance = DefaultTolerance)
        {
            return Math.Abs(color.A - other.A) <= tolerance
                   && Math.Abs(color.R - other.R) <= tolerance
                   && Math.Abs(color.G - other.G) <= tolerance
                   && Math.Abs(color.B - other.B) <= tolerance;
        }
    }
}
