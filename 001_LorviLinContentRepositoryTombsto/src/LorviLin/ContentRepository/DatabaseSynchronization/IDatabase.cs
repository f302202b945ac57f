/*
 * Describes a database file on disk; the synchronization code never downloads or deletes a
 * database whose Version is null.
 */
using System;
using LorviLin.Common.FileOrFolder;

namespace LorviLin.ContentRepository.DatabaseSynchronization
{
	public interface IDatabase
	{
		string DirectoryPath { get; }
		string FullName { get; }
		string FileName { get; }
		string FriendlyName { get; }
		long? Version { get; }
		IFile File { get; }
		void Delete();
	}
}
