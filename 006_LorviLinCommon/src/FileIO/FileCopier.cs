using System.IO;
using Microsoft.VisualBasic;
using LorviLin.Common.Logging;

namespace LorviLin.Common.FileIO
{
    /// <summary>
    /// Copies in 1 KB blocks.
    /// </summary>
    public class FileCopier
    {
        /// <param name="sourceFile">The file to copy, can be a network path</param>
        /// <param name="destinationInfo">The wanted destination file, can be a network path</param>
        public static void NonAtomicFileCopy(FileInfo sourceFile, FileInfo destinationInfo)
        {
            byte[] buffer = new byte[1024];
            using (FileStream source = sourceFile.Open(FileMode.Open))
            using (FileStream destination = destinationInfo.Open(FileMode.Create))
            {
                Log.Info("Copying from " + sourceFile.FullName + " to " + destinationInfo.FullName);
                int read;
                while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
                {
                    destination.Write(buffer, 0, read);
                }
            }        
        }
    }
}
