/*
 * Converts WPF points to integer points by truncating toward zero (2.9 gives 2, -1.7 gives -1) and
 * tests containment with all four rectangle edges inclusive.
 */
namespace LorviLin.Common.Extensions
{
    using System.Drawing;

    public static class PointExtensions
    {
        public static Point ToDrawingPoint(this System.Windows.Point point)
        {
            return new Point((int)point.X, (int)point.Y);
        }

        public static bool IsInRectangle(this Point point, Rectangle rect)
        {
            return point.X >= rect.Left && point.X <= rect.Left + rect.Width &&
                   point.Y >= rect.Top && point.Y <= rect.Top + rect.Height;
        }
    }
}
