namespace LorviLin.Common.Style
{
    public interface IFontDescription
    {
        /// <summary>
        /// The font as the user reads it in a message, such as "Arial 12 Bold".
        /// </summary>
        string GetShortFontDescription();
    }
}
