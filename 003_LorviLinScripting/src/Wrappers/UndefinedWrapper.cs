namespace LorviLin.Scripting.Wrappers
{
    /// <summary>
    /// The value of a bare return.
    /// </summary>
    public class UndefinedWrapper : ValueWrapper
    {
        public override object? ToPrimitive()
        {
            return null;
        }

        public override string ToString()
        {
            return "undefined";
        }
    }
}
