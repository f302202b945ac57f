using System;
using System.Diagnostics;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Helpers
{
    /// <summary>
    /// Logs how long a block took: the clock runs from creation until disposal, when the
    /// operation's name and its duration are written to the log.
    /// </summary>
    public sealed class PerformanceLogging : IDisposable
    {
        private readonly string _operation;
        private readonly Stopwatch _stopwatch = Stopwatch.StartNew();

        public PerformanceLogging(string operation)
        {
            _operation = operation;
        }

        public void Dispose()
        {
            _stopwatch.Stop();
            Log.Info($"[Performance] {_operation}: {_stopwatch.ElapsedMilliseconds} ms");
        }
    }
}
