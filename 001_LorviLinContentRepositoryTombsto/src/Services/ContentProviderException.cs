/*
 * Exception carrying only a message, passed to the base Exception.
 */
using System;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public class ContentProviderException : Exception
    {
        public ContentProviderException(string message) : base(message)
        { }
    }
}
