/*
 * Exception carrying only a message, which is passed straight to the base Exception.
 */
using System;

namespace LorviLin.Common
{
    public class UserDialogException : Exception
    {
        public UserDialogException(string message) : base(message) { }
    }
}
