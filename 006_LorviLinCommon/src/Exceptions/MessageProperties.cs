namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// The part of a MessageException that the user is shown.
    /// </summary>
    public class MessageProperties
    {
        public string Message { get; set; }
    }
}
