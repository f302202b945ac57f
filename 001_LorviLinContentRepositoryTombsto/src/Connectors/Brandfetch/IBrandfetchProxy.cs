using System.Collections.Generic;
using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch
{
    /// <summary>
    /// The logo searches and downloads the Brandfetch connector asks for.
    /// </summary>
    public interface IBrandfetchProxy
    {
        bool HasMoreToDisplay { get; }
        Task<List<LogoDTO>> GetLogosAsync(string searchString, int limit, int? skip = null);
        Task<Queue<string>> GetDomainsCacheAsync(string searchString);
        Task<string> DownloadImageToLocalPathAsync(string imageIdentifier);
    }
}
