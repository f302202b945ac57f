/*
 * Pairs a download's remote file name with its local file name.
 */
namespace LorviLin.Common.Bits
{
    public interface IDownloadJob
    {
        string RemoteFileName { get; }
        string LocalFileName { get; }
    }
}
