using System;

namespace LorviLin.Common.Extensions
{
    public static class LazyExtensions
    {
        /// <summary>
        /// Disposes the value if it was created and is disposable; an uncreated value stays uncreated.
        /// </summary>
        public static void DisposeInstance<T>(this Lazy<T> lazy)
        {
            if (lazy.IsValueCreated)
                (lazy.Value as IDisposable)?.Dispose();
        }
    }
}
