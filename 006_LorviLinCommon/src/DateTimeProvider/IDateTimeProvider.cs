using System;

namespace LorviLin.Common.DateTimeProvider
{
    /// <summary>
    /// The current time, behind an interface so that the code measuring delays (how long ago a
    /// paste happened, how old a notification is) reads it from one place.
    /// </summary>
    public interface IDateTimeProvider
    {
        DateTime Now();
    }
}
