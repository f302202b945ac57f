using System.Web;

namespace LorviLin.Common.Network.WebRequest
{
    public static class MimeTypesHelper
    {
        /// <summary>
        /// The MIME type of an extension given without its dot ("json" gives application/json);
        /// an unknown one gives application/octet-stream.
        /// </summary>
        public static string GetMimeType(string extensionWithoutDot)
        {
            return MimeMapping.GetMimeMapping("file." + extensionWithoutDot);
        }
    }
}
