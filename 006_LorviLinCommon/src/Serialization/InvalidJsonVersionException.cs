using System;
using LorviLin.Common.Exceptions;

namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// The JSON needs a more recent version than this one.
    /// </summary>
    public class InvalidJsonVersionException : MessageException
    {
        public Version ExpectedVersion { get; }

        public InvalidJsonVersionException(string message, Version expectedVersion) : base(message)
        {
            ExpectedVersion = expectedVersion;
        }
    }
}
