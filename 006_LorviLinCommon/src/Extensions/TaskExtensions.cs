using System.Threading.Tasks;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Extensions
{
    public static class TaskExtensions
    {
        /// <summary>
        /// Lets the task run without waiting for it; its failure is logged instead of being lost.
        /// </summary>
        public static void FireAndForget(this Task task)
        {
            task.ContinueWith(t => Log.Error("A background task failed", t.Exception), TaskContinuationOptions.OnlyOnFaulted);
        }
    }
}
