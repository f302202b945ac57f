/*
 * Names the two dynamic formats a column model may carry: Path and Image.
 */
namespace LorviLin.SQLiteWrapper
{
    public enum DynamicFormatType
    {
        Path,
        Image
    }
}
