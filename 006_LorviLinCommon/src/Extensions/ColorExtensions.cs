using System.Windows.Media;

namespace LorviLin.Common.Extensions
{
    public static class ColorExtensions
    {
        public static SolidColorBrush ToSolidColorBrush(this Color color)
        {
            return new SolidColorBrush(color);
        }

        public static System.Drawing.Color ToDrawingColor(this Color color)
        {
            return System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>
        /// True when each channel differs by at most the tolerance, so colors that Office rounds
        /// differently from the computed RGB still compare equal.
        /// </summary>
        public static bool AlmostEquals(this System.Drawing.Color color, System.Drawing.Color other, int tolerance = 2)
        {
            return System.Math.Abs(color.A - other.A) <= tolerance && System.Math.Abs(color.R - other.R) <= tolerance &&
                   System.Math.Abs(color.G - other.G) <= tolerance && System.Math.Abs(color.B - other.B) <= tolerance;
        }
    }
}
