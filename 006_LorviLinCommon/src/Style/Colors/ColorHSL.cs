namespace LorviLin.Common.Style.Colors
{
    /// <summary>
    /// A colour as hue (0 to 360), saturation and lightness (0 to 1).
    /// </summary>
    public class ColorHSL
    {
        public ColorHSL(double h, double s, double l)
        {
            H = h;
            S = s;
            L = l;
        }

        public double H { get; }
        public double S { get; }
        public double L { get; }
    }
}
