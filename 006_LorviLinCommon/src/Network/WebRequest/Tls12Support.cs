using System.Net;

namespace LorviLin.Common.Network.WebRequest
{
    public static class Tls12Support
    {
        /// <summary>
        /// Adds TLS 1.2 to the protocols this process may use, keeping the others.
        /// </summary>
        public static void EnableTls12Support()
        {
            ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
        }
    }
}
