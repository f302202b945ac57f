/*
 * Contract for removing stats files once the server has confirmed it received them.
 */
using System.Collections.Generic;

namespace LorviLin.Stats.Processing
{
    public interface IStatsFilesDeleter
    {
        void Delete(IList<string> processedFileNames);
    }
}
