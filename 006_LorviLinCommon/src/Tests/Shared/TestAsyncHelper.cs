/*
 * Stands in for IAsyncHelper in tests. Each method invokes the action directly on the calling
 * thread and ignores any cancellation token, so effects are visible as soon as the call returns.
 */
using System;
using System.Threading;
using LorviLin.Common;

namespace Tests.Shared
{
    public class TestAsyncHelper : IAsyncHelper
    {
        public void RunAsync(Action action)
        {
            action();
        }

        public void RunAsync(Action action, CancellationToken cancellationToken)
        {
            action();
        }

        public void DispatchToMainThread(Action action)
        {
            action();
        }
    }
}
