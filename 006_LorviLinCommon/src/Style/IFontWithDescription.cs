namespace LorviLin.Common.Style
{
    /// <summary>
    /// A font that slide checks compare (by Equals) and describe to the user.
    /// </summary>
    public interface IFontWithDescription : IFontDescription
    {
    }
}
