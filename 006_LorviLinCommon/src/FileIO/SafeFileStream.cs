/*
 * Opens a FileStream and retries on IOException or UnauthorizedAccessException. After each failure
 * it logs an error and sleeps retryIntervalInMs, until maxWaitingTimeInMs has passed since the
 * first attempt. It then throws an IOException. A zero or negative wait time makes it throw at
 * once without trying.
 */
using log4net;
using System;
using System.IO;
using System.Threading;
using LorviLin.Common.Logging;

namespace LorviLin.Common.FileIO
{
    public class SafeFileStream
    {
        public static FileStream GetSafeFileStream(string filepath, FileMode mode, FileAccess access, int maxWaitingTimeInMs = 1000, int retryIntervalInMs = 100)
        {
            // A zero interval becomes 1 ms, so the sleep is not zero and the attempt count in the
            // final message does not divide by zero.
            if (retryIntervalInMs == 0) retryIntervalInMs = 1;
            DateTime StartTime = DateTime.Now;
            while (DateTime.Compare(DateTime.Now, StartTime.AddMilliseconds(maxWaitingTimeInMs)) < 0)
            {
                try
                {
                    return new FileStream(filepath, mode, access);
                }
                catch (Exception  ex)  when (ex is IOException || ex is System.UnauthorizedAccessException) 
                {
                    Log.Error("SafeFileStream couldn't get a " + mode + " lock on the file. Trying again in " + retryIntervalInMs + "ms. " + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace, ex);
                    Thread.Sleep(retryIntervalInMs);
                }
            }
            // The count is computed, not measured: 1000 ms / 100 ms reports 10, whatever number of
            // attempts actually ran.
            throw new IOException("SafeFileStream couldn't get a " + mode + " lock on the file: '" + filepath + "'. Tried " + Math.Truncate(Convert.ToDouble(maxWaitingTimeInMs) / retryIntervalInMs) + " time(s) with a " + retryIntervalInMs + "ms interval.");
        }
    }
}
