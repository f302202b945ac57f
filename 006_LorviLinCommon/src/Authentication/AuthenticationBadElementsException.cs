using System;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// The authorization server's answer holds elements that do not check out (such as the state).
    /// </summary>
    public class AuthenticationBadElementsException : Exception
    {
        public AuthenticationBadElementsException(string message) : base(message)
        {
        }
    }
}
