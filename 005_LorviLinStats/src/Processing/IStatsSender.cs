/*
 * Contract for uploading stats files and returning the names of the files the server reports as
 * processed.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using LorviLin.Stats.Tracking;

namespace LorviLin.Stats.Processing
{
    public interface IStatsSender
    {
        Task<IList<string>> SendStatsAsync(IList<FileInfo> statsFilesToSend);
    }
}
