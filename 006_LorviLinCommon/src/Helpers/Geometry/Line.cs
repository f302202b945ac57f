/*
 * Models a straight segment between two `Point` references, where `Left` is x and `Top` is y, with
 * larger `Top` treated as higher. Most methods return values or new objects.
 * `AdjustLineToFitBetweenTwoAxes` instead edits the shared `Point` objects in place, so the
 * caller's points move too.
 */
using System;

namespace LorviLin.Common.Helpers.Geometry
{
    public class Line
    {
        public Line(Point startPoint, Point endPoint)
        {
            this.StartPoint = startPoint;
            this.EndPoint = endPoint;
        }

        public Point StartPoint { get; set; }

        public Point EndPoint { get; set; }

        /// <summary>
        /// Rotates both ends about the midpoint by minus the line's angle, giving a horizontal line
        /// of the same length and centre: (0,0)–(2,2) has angle π/4 and midpoint (1,1), and becomes
        /// (1−√2,1)–(1+√2,1).
        /// </summary>
        public Line GetFlattenedLine()
        {
            var middlePoint = this.GetMiddlePoint();
            var angleInRad = this.GetAngleInRad();

            var flattenedStartPoint = this.StartPoint.GetRotatedPointAround(middlePoint, -angleInRad);
            var flattenedEndPoint = this.EndPoint.GetRotatedPointAround(middlePoint, -angleInRad);

            return new Line(flattenedStartPoint, flattenedEndPoint);
        }

        public double GetMiddlePointTop()
        {
            return (this.StartPoint.Top + this.EndPoint.Top) / 2;
        }

        private Point GetMiddlePoint()
        {
            return new Point(this.GetMiddlePointLeft(), this.GetMiddlePointTop());
        }

        private double GetMiddlePointLeft()
        {
            // The formula start + half the difference equals the plain average of the two `Left`
            // values.
            return this.StartPoint.Left + (this.EndPoint.Left - this.StartPoint.Left) / 2;
        }

        /// <summary>
        /// Uses y = slope·x + intercept: for (0,1)–(2,5) the slope is 2 and the intercept 1, so x =
        /// 3 gives 7. When both ends share `Left`, the slope is a division by zero and yields
        /// infinity or NaN.
        /// </summary>
        public double GetYvalueForXvalue(double x)
        {
            return (this.GetSlopeOfTheEquation() * x) + this.GetYInterceptFromLinearEquation();
        }

        /// <summary>
        /// `Atan2` gives an angle in (−π, π], so the result lies in (−180, 180] degrees, measured
        /// from start to end.
        /// </summary>
        public double GetAngleInDegrees()
        {
            return this.GetAngleInRad() * 180 / Math.PI;
        }

        private double GetAngleInRad()
        {
            var deltaY = this.EndPoint.Top - this.StartPoint.Top;
            var deltaX = this.EndPoint.Left - this.StartPoint.Left;

            return Math.Atan2(deltaY, deltaX);
        }

        /// <summary>
        /// Shifts the line up or down so both ends fit between the axes, keeping the vertical span
        /// where it fits. With bottom 0, top 10 and ends at Top 4 and 13, the overflow is 3, so the
        /// ends become 7 and 10. When the span exceeds the band, both ends are clamped to the axes.
        /// </summary>
        public void AdjustLineToFitBetweenTwoAxes(double bottomAxis, double topAxis)
        {
            Point topPoint, bottomPoint;
            // On equal `Top` values, `EndPoint` is taken as the top point, matching
            // `GetHighestPointTop`.
            if (this.StartPoint.Top <= this.EndPoint.Top)
            {
                topPoint = this.EndPoint;
                bottomPoint = this.StartPoint;
            }
            else
            {
                topPoint = this.StartPoint;
                bottomPoint = this.EndPoint;
            }

            var topOverflow = topPoint.Top - topAxis;
            if (topOverflow > 0)
            {
                topPoint.Top = topAxis;
                bottomPoint.Top = Math.Min(bottomPoint.Top + topOverflow, topAxis);
            }

            var bottomOverflow = bottomAxis - bottomPoint.Top;
            if (bottomOverflow > 0)
            {
                topPoint.Top = Math.Max(topPoint.Top - bottomOverflow, bottomAxis);
                bottomPoint.Top = bottomAxis;
            }
        }

        public double GetHighestPointTop()
        {
            if (this.StartPoint.Top <= this.EndPoint.Top)
            {
                return this.EndPoint.Top;
            }

            return this.StartPoint.Top;
        }

        public double GetLowestPointTop()
        {
            if (this.StartPoint.Top >= this.EndPoint.Top)
            {
                return this.EndPoint.Top;
            }

            return this.StartPoint.Top;
        }

        /// <summary>
        /// Compares only `Left` ranges and treats each line's range as `StartPoint.Left` to
        /// `EndPoint.Left`, so it expects start to the left of end. Touching ends count as
        /// overlapping.
        /// </summary>
        public bool Overlaps(Line otherLine)
        {
            return (this.StartPoint.Left >= otherLine.StartPoint.Left && this.StartPoint.Left <= otherLine.EndPoint.Left)
                   || (this.EndPoint.Left >= otherLine.StartPoint.Left && this.EndPoint.Left <= otherLine.EndPoint.Left)
                   || (otherLine.StartPoint.Left >= this.StartPoint.Left && otherLine.StartPoint.Left <= this.EndPoint.Left)
                   || (otherLine.EndPoint.Left >= this.StartPoint.Left && otherLine.EndPoint.Left <= this.EndPoint.Left);
        }

        private double GetSlopeOfTheEquation()
        {
            return (this.EndPoint.Top - this.StartPoint.Top) / (this.EndPoint.Left - this.StartPoint.Left);
        }

        private double GetYInterceptFromLinearEquation()
        {
            // Solves `StartPoint.Top` = slope·`StartPoint.Left` + b for b.
            return this.StartPoint.Top - (this.StartPoint.Left * this.GetSlopeOfTheEquation());
        }
    }
}
