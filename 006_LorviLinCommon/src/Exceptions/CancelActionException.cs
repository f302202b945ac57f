using System;

namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// The user cancelled the action: nothing is to be shown.
    /// </summary>
    public class CancelActionException : Exception
    {
        public CancelActionException() : base("The action was cancelled by the user.")
        {
        }
    }
}
