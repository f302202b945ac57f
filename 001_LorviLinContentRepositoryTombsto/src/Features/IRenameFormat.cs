using System.Threading.Tasks;

namespace LorviLin.ContentRepository.Tombstone.Features
{
    /// <summary>
    /// A connector that can rename the files of a format.
    /// </summary>
    public interface IRenameFormat
    {
        Task RenameFormatAsync(string formatName, string newName);
    }
}
