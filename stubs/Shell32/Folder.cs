// Stand-in for Shell32, the Windows Shell COM library (Shell.Application) the engine (002) reads a
// file's detail columns with (CommonTools.ExtendedFileAttributes). No registry serves it and the
// Windows Shell exists only on Windows: these are the interop interfaces its callers name; the
// Shell object itself is reached late-bound through its ProgID, which only Windows registers.
namespace Shell32
{
    /// <summary>A Shell folder.</summary>
    public interface Folder
    {
        FolderItem ParseName(string name);

        string GetDetailsOf(object item, int column);
    }

    /// <summary>An item of a Shell folder.</summary>
    public interface FolderItem
    {
    }
}
