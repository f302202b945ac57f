using System;
using System.Threading.Tasks;

namespace LorviLin.ContentRepository.Tombstone.Helpers.FileReader
{
    /// <summary>
    /// Computes a value once, on the thread pool, and keeps it. A failed computation is not kept:
    /// the next ValueAsync starts it again.
    /// </summary>
    internal class AsyncLazyWithoutExceptionCaching<T>
    {
        private readonly Func<Task<T>> _factory;
        private readonly object _lock = new object();
        private Task<T> _task;

        private AsyncLazyWithoutExceptionCaching(Func<Task<T>> factory)
        {
            _factory = factory;
        }

        public static AsyncLazyWithoutExceptionCaching<T> OnThreadPool(Func<Task<T>> factory)
        {
            return new AsyncLazyWithoutExceptionCaching<T>(() => Task.Run(factory));
        }

        public async Task<T> ValueAsync()
        {
            Task<T> task;
            lock (_lock)
            {
                if (_task == null || _task.IsFaulted || _task.IsCanceled)
                {
                    _task = _factory();
                }
                task = _task;
            }

            return await task;
        }
    }
}
