using System.IO;
using System.Net.Http;
using System.Threading.Tasks;

namespace LorviLin.Common.Network
{
    /// <summary>
    /// How a request to the vendor's services is encoded: it sets the request's content from the body
    /// (none when the body is null) and adds the headers the server needs to read it.
    /// </summary>
    public interface IHeaderEncryptionStrategy
    {
        Task PrepareAsync(HttpRequestMessage request, Stream body, string contentType);
    }
}
