/*
 * Deletes the local copy of a file, then removes its parent folders one level at a time while they
 * are empty. It stops at the first folder that still holds any entry. Any exception is caught and
 * printed.
 */
using LorviLin.Common.FileIO;
using System;
using System.IO;
using System.Linq;

namespace LorviLin.Common.AzureSync.Comparison
{
    public class SyncActionDeleteLocal : ISyncAction
    {
        private readonly Blob _blob;

        public SyncActionDeleteLocal(Blob blob)
        {
            _blob = blob;
        }

        public void Execute(string localRootPath)
        {
            try
            {
                Console.WriteLine("DeleteLocal - Deleting " + _blob.RelativePath);

                string filePath = Path.Combine(localRootPath, _blob.RelativePath);
                string folderPath = Path.GetDirectoryName(filePath);
                FileDeleter.SaferDelete(filePath);
                bool hasParentFolder = true;

                // Example: after deleting a/b/c.txt, an empty b is removed, then a is checked; if
                // a still holds another file, the loop ends there.
                do
                {
                    if (folderPath != null && !Directory.EnumerateFileSystemEntries(folderPath).Any())
                    {
                        string tempFolder = folderPath;
                        // The parent is taken before the folder is deleted, because the next pass
                        // checks that parent.
                        folderPath = Directory.GetParent(folderPath).FullName;
                        FileDeleter.SaferDeleteFolderAndContent(tempFolder);
                    }
                    else
                    {
                        hasParentFolder = false;
                    }
                }
                while (hasParentFolder);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error " + e.Message);
            }
        }
    }
}
