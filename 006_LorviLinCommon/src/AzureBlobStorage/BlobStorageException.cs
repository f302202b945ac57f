/*
 * Thrown by the blob container base when an operation runs before any connection was set up.
 */
using System;

namespace LorviLin.Common.AzureBlobStorage
{
    public class BlobStorageException : Exception
    {
        public BlobStorageException(string message) : base(message)
        {
        }
    }
}
