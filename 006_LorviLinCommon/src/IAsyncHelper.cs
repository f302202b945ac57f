/*
 * Runs actions in the background, optionally with cancellation, or on the main thread.
 */
using System.Threading;

namespace LorviLin.Common
{
    public interface IAsyncHelper
    {
        void RunAsync(System.Action action);
        void RunAsync(System.Action action, CancellationToken cancellationToken);
        void DispatchToMainThread(System.Action action);
    }
}
