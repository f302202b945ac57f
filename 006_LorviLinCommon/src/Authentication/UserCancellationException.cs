using System;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// The user closed the sign-in window.
    /// </summary>
    public class UserCancellationException : Exception
    {
        public UserCancellationException(string message) : base(message)
        {
        }
    }
}
