using System;
using System.Diagnostics;

namespace LorviLin.Common.Helpers
{
    /// <summary>
    /// Measures how long a block takes: the clock runs from creation until disposal, and
    /// ElapsedTime reads it at any moment.
    /// </summary>
    public sealed class TimeTracker : IDisposable
    {
        private readonly Stopwatch _stopwatch = Stopwatch.StartNew();

        public TimeSpan ElapsedTime => _stopwatch.Elapsed;

        public void Dispose() => _stopwatch.Stop();
    }
}
