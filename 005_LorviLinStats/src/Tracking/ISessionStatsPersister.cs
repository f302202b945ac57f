/*
 * Contract for writing a session's statistics to storage.
 */
using System.Collections.Generic;

namespace LorviLin.Stats.Tracking
{
    public interface ISessionStatsPersister
    {
        void Persist(IList<Statistic> stats);
    }
}
