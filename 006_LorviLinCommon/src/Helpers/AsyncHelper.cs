using System;
using System.Threading.Tasks;

namespace LorviLin.Common.Helpers
{
    public static class AsyncHelper
    {
        /// <summary>
        /// Runs an async method on the thread pool and waits for its result. Run from the UI thread,
        /// the method's continuations do not need that thread, so waiting cannot deadlock. Its exception
        /// is thrown as it is, not wrapped.
        /// </summary>
        public static T RunAsyncMethodOnThreadpoolAndGetResult<T>(Func<Task<T>> asyncMethod)
        {
            return Task.Run(asyncMethod).GetAwaiter().GetResult();
        }
    }
}
