/*
 * Contract for choosing which stats files are ready to be uploaded.
 */
using System.Collections.Generic;
using System.IO;

namespace LorviLin.Stats.Processing
{
    public interface IStatsFilesFinder
    {
        IList<FileInfo> GetFilesToSend();
    }
}
