using System;
using System.IO;

namespace LorviLin.Common.FileOrFolder
{
    using Config;
    using Extensions;

    public static class IFolderExtensions
    {
        /// <summary>
        /// Key method used to copy the content of a folder to the context used. It takes in consideration the permission 
        /// issue of a user mode to access onedrive content (explorer view). It replaces any existing content locally 
        /// </summary>
        /// <param name="folder">the folder to copy</param>
        /// <param name="destinationPath">the destination folder in the context used -- never modified</param>
        /// <param name="copiedFilePattern">The Regex pattern used to copied files</param>
        public static void CopyToLocalPath(this IFolder folder, string destinationPath, string copiedFilePattern)
        {
            // The copy goes into a subfolder named after the source folder, inside
            // destinationPath.
            var copiedFolder = Path.Combine(destinationPath, folder.Name);
            var replacedFolder = FileSystem.EnsureFolderIsCreated(copiedFolder);
            // Existing content is deleted before copying, so no old files remain and the file
            // copies below never meet an existing file.
            replacedFolder.SaferDeleteContent();

            // Processing folders
            folder.EnumerateFolders("*").ForEach(f => f.CopyToLocalPath(replacedFolder.FullName, copiedFilePattern));

            // Processing files
            folder.EnumerateFiles(copiedFilePattern).ForEach(file =>
            {
                // The pattern filters files only. Every subfolder is copied, even one that ends up
                // empty.
                var destinationFile = Path.Combine(replacedFolder.FullName, file.Name);
                file.CopyTo(destinationFile);
            });
        }
    }
}
