/*
 * Holds a mutable 2D position; rotation leaves it unchanged and returns a new point.
 */
using System;

namespace LorviLin.Common.Helpers.Geometry
{
    public class Point
    {
        public Point(double left, double top)
        {
            this.Left = left;
            this.Top = top;
        }

        public double Left { get; set; }

        public double Top { get; set; }

        /// <summary>
        /// Applies the standard 2D rotation about `p`: (1,0) rotated π/2 around (0,0) gives (0,1),
        /// within floating-point error.
        /// </summary>
        public Point GetRotatedPointAround(Point p, double rad)
        {
            var x = p.Left + (this.Left - p.Left) * Math.Cos(rad) - (this.Top - p.Top) * Math.Sin(rad);
            var y = p.Top + (this.Left - p.Left) * Math.Sin(rad) + (this.Top - p.Top) * Math.Cos(rad);

            return new Point(x, y);
        }
    }
}
