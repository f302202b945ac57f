using System;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Extensions
{
    public static class TaskExtensions2
    {
        public static Task CompletedTask => Task.CompletedTask;

        /// <summary>
        /// Lets the task run without waiting for it. Its failure goes to onError when given, else to the log,
        /// instead of being lost.
        /// </summary>
        public static void FireAndForget(this Task task, Action<Exception> onError = null)
        {
            task.ContinueWith(t =>
            {
                var exception = t.Exception?.InnerExceptions.Count == 1 ? t.Exception.InnerException : t.Exception;
                if (onError != null)
                {
                    onError(exception);
                }
                else
                {
                    Log.Error("A background task failed", exception);
                }
            }, TaskContinuationOptions.OnlyOnFaulted);
        }

        /// <summary>
        /// Ends when all the tasks have, or as soon as one fails, with that task's exception.
        /// </summary>
        public static async Task WhenAllOrWhenFirstFailAsync(params Task[] tasks)
        {
            var remaining = tasks.ToList();
            while (remaining.Any())
            {
                var finished = await Task.WhenAny(remaining);
                await finished;
                remaining.Remove(finished);
            }
        }
    }
}
