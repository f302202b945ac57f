using System;
using System.Collections.Generic;

namespace LorviLin.Common.Style
{
    /// <summary>
    /// A font as Office documents hold it: name, size in points, colour (OLE RGB), bold, italic and
    /// underline kind (an Office underline style value; 0 or the "none" value of the application means none).
    /// Two styles are equal when all of these are.
    /// </summary>
    public class FontStyle : IFontWithDescription, IEquatable<FontStyle>
    {
        public FontStyle(string name, float size, int color, bool isBold, bool isItalic, int underline)
        {
            Name = name;
            Size = size;
            Color = color;
            IsBold = isBold;
            IsItalic = isItalic;
            Underline = underline;
        }

        public string Name { get; }
        public float Size { get; }
        public int Color { get; }
        public bool IsBold { get; }
        public bool IsItalic { get; }
        public int Underline { get; }

        /// <summary>
        /// False for the font of a range mixing fonts, which Office reports without a name or size.
        /// </summary>
        public bool IsValid => !string.IsNullOrEmpty(Name) && Size > 0;

        public string GetShortFontDescription()
        {
            var parts = new List<string> { Name, Size.ToString("0.#") };
            if (IsBold)
            {
                parts.Add("Bold");
            }
            if (IsItalic)
            {
                parts.Add("Italic");
            }
            return string.Join(" ", parts);
        }

        public bool Equals(FontStyle other)
        {
            return other != null && Name == other.Name && Size.Equals(other.Size) && Color == other.Color
                   && IsBold == other.IsBold && IsItalic == other.IsItalic && Underline == other.Underline;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as FontStyle);
        }

        public override int GetHashCode()
        {
            return (Name?.GetHashCode() ?? 0) ^ Size.GetHashCode() ^ Color ^ (IsBold ? 1 : 0) ^ (IsItalic ? 2 : 0) ^ (Underline << 2);
        }
    }
}
