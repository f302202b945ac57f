using System;
using System.Collections.Generic;
using System.IO;
using LorviLin.Common.FileOrFolder;
using LorviLin.ContentRepository.DataBaseModel;
using LorviLin.ContentRepository.Tombstone;
using LorviLin.SQLiteWrapper;

namespace LorviLin.Tests.Tombstone
{
    /// <summary>
    /// Tombstone databases in a temporary folder, laid out as the add-in keeps them: one folder a
    /// database, one "N.sqlite" file a version.
    /// </summary>
    internal static class TombstoneTestDatabases
    {
        /// <summary>
        /// In lower case, because the add-in lower-cases the file-system paths of content sources.
        /// </summary>
        public static string NewFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), "lorvilin-tombstone-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// Creates the database file with the default tables and schema.
        /// </summary>
        public static string Create(string databaseFolder, int version)
        {
            Directory.CreateDirectory(databaseFolder);
            var file = Path.Combine(databaseFolder, version + ".sqlite");
            new DynamicDatabase<ColumnModel>("Data Source=" + file, "Schema", "Tombstones",
                TombstoneDatabaseWrapper.SchemaTableDefaultColumnNameTypes,
                TombstoneDatabaseWrapper.ContentTableDefaultColumnNameTypes,
                TombstoneDatabaseWrapper.DefaultSchema).Dispose();
            return file;
        }
    }

    /// <summary>
    /// What the add-in hands in for each database it finds.
    /// </summary>
    internal class TestTombstoneDatabase : ITombstoneDatabase
    {
        public TestTombstoneDatabase(string name, string localParentFolder, string libraryParentFolder = null)
        {
            Name = name;
            PathToParentFolderLocally = Path.Combine(localParentFolder, name);
            ParentFolderInLibrary = libraryParentFolder == null ? null : new LocalFolder(Path.Combine(libraryParentFolder, name));
        }

        public string Name { get; }
        public IFolder ParentFolderInLibrary { get; }
        public string PathToParentFolderLocally { get; }
        public string PathToParentFolderInConfig => null;
        public List<int> SqliteVersionsInLibrary => new List<int>();
        public bool AvailableLocally { get; set; } = true;
    }
}
