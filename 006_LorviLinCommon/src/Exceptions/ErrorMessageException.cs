using System;

namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// A failure whose message is shown to the user as an error.
    /// </summary>
    public class ErrorMessageException : MessageException
    {
        public ErrorMessageException(string message) : base(message)
        {
        }

        public ErrorMessageException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
