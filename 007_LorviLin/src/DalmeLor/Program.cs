using System.ServiceProcess;

namespace DalmeLor
{
    internal static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        private static void Main()
        {
            using (var service = new DalmeLor())
            {
                // Blocks until the service stops, and the service is disposed afterwards.
                ServiceBase.Run(service);
            }
        }
    }
}
