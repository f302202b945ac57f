using System;
using System.Drawing;
using System.Globalization;
using Microsoft.VisualBasic;

namespace LorviLin.Common.Style.Colors
{
    /// <summary>
    /// Conversions between the colour forms the suite meets: OLE colours of Office (0x00BBGGRR), .NET
    /// colours, HTML "#RRGGBB" text, HSL, and theme colours with their tint or shade.
    /// </summary>
    public static class ColorConverter
    {
        public static Color ColorOleToColor(int oleColor)
        {
            return ColorTranslator.FromOle(oleColor);
        }

        public static string ConvertColorToHtmlHexa(Color color)
        {
            return $"#{color.R:X2}{color.G:X2}{color.B:X2}";
        }

        public static string ConvertColorToHtmlHexa(int oleColor)
        {
            return ConvertColorToHtmlHexa(ColorOleToColor(oleColor));
        }

        public static string ConvertRgbToHtml(int oleColor)
        {
            return ConvertColorToHtmlHexa(oleColor);
        }

        public static Color HtmlHexaToColor(string htmlColor)
        {
            var rgb = int.Parse(htmlColor.TrimStart('#'), NumberStyles.HexNumber);
            return Color.FromArgb((rgb >> 16) & 0xFF, (rgb >> 8) & 0xFF, rgb & 0xFF);
        }

        public static int HexaToColorOle(string htmlColor)
        {
            return ColorTranslator.ToOle(HtmlHexaToColor(htmlColor));
        }

        public static ColorHSL RgbToHsl(Color color)
        {
            return new ColorHSL(color.GetHue(), color.GetSaturation(), color.GetBrightness());
        }

        public static Color HslToRgb(ColorHSL hsl)
        {
            if (hsl.S <= 0)
            {
                var gray = ToByte(hsl.L);
                return Color.FromArgb(gray, gray, gray);
            }
            var q = hsl.L < 0.5 ? hsl.L * (1 + hsl.S) : hsl.L + hsl.S - hsl.L * hsl.S;
            var p = 2 * hsl.L - q;
            var h = hsl.H / 360;
            return Color.FromArgb(ToByte(HueToRgb(p, q, h + 1.0 / 3)), ToByte(HueToRgb(p, q, h)), ToByte(HueToRgb(p, q, h - 1.0 / 3)));
        }

        private static double HueToRgb(double p, double q, double t)
        {
            t = t < 0 ? t + 1 : t > 1 ? t - 1 : t;
            if (t < 1.0 / 6) return p + (q - p) * 6 * t;
            if (t < 1.0 / 2) return q;
            if (t < 2.0 / 3) return p + (q - p) * (2.0 / 3 - t) * 6;
            return p;
        }

        private static int ToByte(double value)
        {
            return (int)Math.Round(Math.Max(0, Math.Min(1, value)) * 255);
        }

        /// <summary>
        /// The colour of a theme (an Office ThemeColorScheme) for an Excel theme colour index, lightened by a
        /// positive tint or darkened by a negative shade as Office does it on the lightness.
        /// </summary>
        public static Color ThemeToRgbColor(object themeColorScheme, int themeColor, double tintAndShade)
        {
            var themeColorFormat = Interaction.CallByName(themeColorScheme, "Colors", CallType.Get, themeColor);
            var hsl = RgbToHsl(ColorOleToColor(Convert.ToInt32(Interaction.CallByName(themeColorFormat, "RGB", CallType.Get))));
            var lightness = tintAndShade >= 0 ? hsl.L * (1 - tintAndShade) + tintAndShade : hsl.L * (1 + tintAndShade);
            return HslToRgb(new ColorHSL(hsl.H, hsl.S, lightness));
        }

        /// <summary>
        /// The Office theme colour index (MsoThemeColorIndex) for an Excel theme colour (XlThemeColor): the
        /// first four are Text 1, Background 1, Text 2 and Background 2; the others keep their number.
        /// </summary>
        public static int GetBackgroundThemeColor(int excelThemeColor)
        {
            return excelThemeColor >= 1 && excelThemeColor <= 4 ? excelThemeColor + 12 : excelThemeColor;
        }
    }
}
