using System;

namespace LorviLin.Common.Authentication
{
    /// <summary>
    /// Exception with an error code. Should be used instead of System.Security.Authentication.AuthenticationException
    /// to ensure the error code is properly passed on localhost.
    /// </summary>
    public class AuthenticationException : Exception
    {
        /// <summary>
        /// Carried next to the message so callers can branch on a code instead of parsing the
        /// message text.
        /// </summary>
        public readonly string ErrorCode;

        public AuthenticationException(string message, string errorCode) : base(message)
        {
            ErrorCode = errorCode;
        }
    }
}
