using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text.RegularExpressions;

namespace LorviLin.Common.Extensions
{
    public static class ZipArchiveExtensions
    {
        /// <summary>
        /// A new entry; an entry of that name already in the archive stops it (an archive being
        /// created can't be read, so there it is not looked for).
        /// </summary>
        public static ZipArchiveEntry CreateEntryOrThrow(this ZipArchive archive, string entryName, CompressionLevel compressionLevel = CompressionLevel.Optimal)
        {
            if (archive.Mode != ZipArchiveMode.Create && archive.GetEntry(entryName) != null)
            {
                throw new IOException($"The archive already holds an entry named {entryName}.");
            }
            return archive.CreateEntry(entryName, compressionLevel);
        }

        /// <summary>
        /// A new entry holding the file's content; an entry of that name already in the archive stops it.
        /// </summary>
        public static ZipArchiveEntry CreateEntryFromFileOrThrow(this ZipArchive archive, string sourceFileName, string entryName, CompressionLevel compressionLevel)
        {
            var entry = archive.CreateEntryOrThrow(entryName, compressionLevel);
            using (var source = File.OpenRead(sourceFileName))
            using (var destination = entry.Open())
            {
                source.CopyTo(destination);
            }
            return entry;
        }

        /// <summary>
        /// The names of the files the archive holds, without their folders; folder entries are left out.
        /// </summary>
        public static IList<string> GetFileNames(this ZipArchive archive)
        {
            return archive.Entries.Where(entry => entry.Name.Length > 0).Select(entry => entry.Name).ToList();
        }

        /// <summary>
        /// Adds every file of the folder and its subfolders under entryPrefix, with '/' between folders,
        /// but those whose name matches one of the excluded patterns (regular expressions). With
        /// readOpenedFiles, files that another program holds open (logs, open documents) are read too.
        /// </summary>
        public static void RecursivelyZipDirectory(this ZipArchive archive, DirectoryInfo folder, string entryPrefix, CompressionLevel compressionLevel,
            bool readOpenedFiles, IEnumerable<string> excludedFileNamePatterns)
        {
            var excluded = (excludedFileNamePatterns ?? Enumerable.Empty<string>()).Select(pattern => new Regex(pattern)).ToList();
            foreach (var file in folder.GetFiles().Where(f => !excluded.Any(regex => regex.IsMatch(f.Name))))
            {
                if (readOpenedFiles)
                {
                    archive.CreateEntryFromOpenedFile(file.FullName, entryPrefix + file.Name, compressionLevel);
                }
                else
                {
                    archive.CreateEntryFromFile(file.FullName, entryPrefix + file.Name, compressionLevel);
                }
            }
            foreach (var subFolder in folder.GetDirectories())
            {
                archive.RecursivelyZipDirectory(subFolder, entryPrefix + subFolder.Name + "/", compressionLevel, readOpenedFiles, excludedFileNamePatterns);
            }
        }
    }
}
