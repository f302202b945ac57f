using System;

namespace LorviLin.Common.DateTimeProvider
{
    /// <summary>
    /// The current local time, behind an interface so that time-dependent code can be given another clock.
    /// </summary>
    public interface IDateTimeProvider
    {
        DateTime Now();
    }

    public class SystemDateTimeProvider : IDateTimeProvider
    {
        public DateTime Now() => DateTime.Now;
    }
}
