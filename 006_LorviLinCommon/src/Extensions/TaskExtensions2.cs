using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Threading;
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
    

        public static void FireAndForget(this DispatcherOperation operation, Action<Exception> onError = null)
        {
            operation.Task.FireAndForget(onError);
        }

        /// <summary>
        /// For an async method run by the dispatcher: the failure of the method itself is reported.
        /// </summary>
        public static void FireAndForget(this DispatcherOperation<Task> operation, Action<Exception> onError = null)
        {
            operation.Task.Unwrap().FireAndForget(onError);
        }

        /// <summary>
        /// The task's result, or TimeoutException when it takes longer than the timeout (the task goes on).
        /// </summary>
        public static async Task<T> TimeoutAfterAsync<T>(this Task<T> task, TimeSpan timeout)
        {
            if (await Task.WhenAny(task, Task.Delay(timeout)) != task)
            {
                throw new TimeoutException($"The operation did not end within {timeout}.");
            }
            return await task;
        }
    }
}
