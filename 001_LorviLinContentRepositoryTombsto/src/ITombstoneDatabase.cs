using System.Collections.Generic;
using LorviLin.Common.FileOrFolder;

namespace LorviLin.ContentRepository.Tombstone
{
    /// <summary>
    /// A tombstone database as the add-in finds it: its folder in the library, its local folder,
    /// which holds one "N.sqlite" file per version, and its folder in the configuration.
    /// </summary>
    public interface ITombstoneDatabase
    {
        string Name { get; }
        IFolder ParentFolderInLibrary { get; }
        string PathToParentFolderLocally { get; }
        string PathToParentFolderInConfig { get; }
        List<int> SqliteVersionsInLibrary { get; }
        bool AvailableLocally { get; set; }
    }
}
