namespace LorviLin.Common.Style.Colors
{
    /// <summary>
    /// Turns WPF brushes into the System.Drawing brushes that GDI+ drawing takes.
    /// </summary>
    public static class BrushConverter
    {
        public static System.Drawing.Brush GetSolidBrush(System.Windows.Media.SolidColorBrush brush)
        {
            var color = brush.Color;
            return new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B));
        }
    }
}
