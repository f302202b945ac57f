/*
 * Ensures the BITS service is running, either synchronously or on a thread-pool task, and reports
 * the outcome as a bool instead of throwing.
 */
using System;
using System.ServiceProcess;
using System.Threading.Tasks;
using SharpBits.Base;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Bits
{
    public static class BitsService
    {
        private const string ServiceName = "BITS";

        public static async Task<bool> StartBitsAsync()
        {
            return await Task.Run(StartBits);
        }

        public static bool StartBits()
        {
            try
            {
                var sc = new ServiceController(ServiceName);
                if (IsRunning(sc))
                    return true;

                Logging.Log.Info(
                    $"BITS service status not started yet (current status: {sc.Status}), trying to start it...");

                // Creating and immediately disposing a BitsManager is the only step taken to bring
                // the service up; no ServiceController.Start call is made.
                using (new BitsManager())
                {
                }

                // Waits at most one second. If Running is not reached, WaitForStatus throws a
                // timeout exception, which the catch below logs before returning false.
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(1));

                if (IsRunning(sc))
                    return true;

                Logging.Log.Error($"Exception in {nameof(StartBits)}: BITS service cannot be started (status is {sc.Status})");
            }
            catch (Exception e)
            {
                Logging.Log.Error($"Exception in {nameof(StartBits)}: BITS service cannot be started", e);
            }

            return false;
        }

        private static bool IsRunning(ServiceController sc)
        {
            return sc.Status == ServiceControllerStatus.Running;
        }
    }
}
