using System;

namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// An exception whose message is meant for the user, as it stands.
    /// </summary>
    public class MessageException : Exception
    {
        public MessageException(string message) : base(message)
        {
        }

        public MessageException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// What the user is shown, as it crosses from one application to another.
        /// </summary>
        public MessageProperties MessageProperties => new MessageProperties { Message = Message };
    }
}
