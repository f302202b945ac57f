/*
 * Holds one library entry: its relative path and a modification date, which Synchronizer
 * overwrites when it writes the index. SamePathThan uses plain string equality, so path matching
 * is ordinal and case-sensitive.
 */
using System;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class LibraryStorageUnit
    {
        public readonly string RelativePath;

        public DateTimeOffset LastModifiedDate { get; set; }

        public LibraryStorageUnit(string relativePath, DateTimeOffset lastModifiedDate)
        {
            RelativePath = relativePath;
            LastModifiedDate = lastModifiedDate;
        }

        public bool SamePathThan(LibraryStorageUnit otherFile)
        {
            return RelativePath == otherFile.RelativePath;
        }

    }
}
