/*
 * Holds a bar's left and right `Point` as given; the references are shared, not copied.
 */
namespace LorviLin.Common.Helpers.Geometry
{
    public class BarEdges
    {
        public BarEdges(Point leftPoint, Point rightPoint)
        {
            this.LeftPoint = leftPoint;
            this.RightPoint = rightPoint;
        }

        public Point LeftPoint { get; set; }

        public Point RightPoint { get; set; }
    }
}
