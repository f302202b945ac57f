/*
 * Exception with a fixed message for a failed MSAL silent authentication.
 */
using System;

namespace LorviLin.Common.Authentication
{
    public class SilentAuthenticationException : Exception
    {
        public SilentAuthenticationException() : base("MSAL Silent authentication failed.")
        {

        }
    }
}
