using System;

namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// The action cannot be done in the current state (selection, view...); the message tells the user why.
    /// </summary>
    public class ImpossibleActionMessageException : MessageException
    {
        public ImpossibleActionMessageException(string message) : base(message)
        {
        }

        public ImpossibleActionMessageException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
