using System.Threading.Tasks;

namespace LorviLin.Scripting.Wrappers
{
    public class PromiseWrapper : ValueWrapper
    {
        private readonly Task _task;

        public PromiseWrapper(Task task)
        {
            _task = task;
        }

        /// <summary>
        /// Gets the value in the Task's Result property in an awaited context.
        /// Returns <see langword="null"/> if there is no Result property on the Task (e.g. for Task.Delay).
        /// </summary>
        public async Task<ValueWrapper?> GetResultAsync()
        {
            // Awaiting rethrows the task's failure to the caller.
            await _task;
            // A Result that is not a ValueWrapper also yields null.
            var res = _task.GetType().GetProperty("Result")?.GetValue(_task);
            return res as ValueWrapper;
        }
    }
}
