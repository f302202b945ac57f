/*
 * Rethrows an exception with its original stack trace kept; ExceptionDispatchInfo.Throw always
 * throws, so the return is never reached.
 */
namespace LorviLin.Common.Extensions
{
    using System;
    using System.Runtime.ExceptionServices;

    public static class ExceptionExtensions
    {
        public static Exception Capture(this Exception ex)
        {
            ExceptionDispatchInfo.Capture(ex).Throw();
            return ex;
        }
    }
}
