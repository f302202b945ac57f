/*
 * Represents one file on the local disk by its path and answers each property from a `FileInfo`
 * built anew on every read, so results follow the disk at call time. Dates are reported in UTC.
 * `LastEditor` opens the file as a zip archive and reads a JSON entry to find a name. `GetNewPath`
 * and `MoveTo` are overrides of hooks in `LocalFileOrFolder`, and `GetNewPath` keeps the current
 * extension when a new name is given.
 */
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using Newtonsoft.Json;
using LorviLin.Common.Attributes;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;

namespace LorviLin.Common.FileOrFolder
{
    public class LocalFile : LocalFileOrFolder, IFile
    {
        private const string MetadataFileName = "Content.json";

        /// <summary>
        /// A new `FileInfo` on each access means no state is cached between calls; a file created
        /// or deleted after this object was made is seen by the next property read.
        /// </summary>
        private FileInfo File
        {
            get { return new FileInfo(this.Path); }
        }

        public LocalFile(string path) : base(path)
        {
        }

        public override string Name
        {
            get => this.File.Name;
        }

        public override string FullName
        {
            get => this.File.FullName;
        }

        public override System.DateTime ModificationDate
        {
            get => this.File.LastWriteTimeUtc;
        }

        public override System.DateTime CreationDate
        {
            get => this.File.CreationTimeUtc;
        }

        public override bool Exists
        {
            get => this.File.Exists;
        }

        public override string LastEditor
        {
            get
            {
                try
                {
                    // A file that is not a zip archive makes `ZipFile.Open` throw, and the catch
                    // below turns that into a null result.
                    using (var zip = ZipFile.Open(this.FullName, ZipArchiveMode.Read))
                    {
                        // `GetEntry` returns null when the archive has no entry of this name, so
                        // the `Open` call on the next line throws and the catch below again yields
                        // null.
                        var toolsDataEntry = zip.GetEntry(MetadataFileName);
                        var toolsData = JsonConvert.DeserializeObject<LastEditorWrapper>(new StreamReader(toolsDataEntry.Open()).ReadToEnd());

                        return toolsData.LastEditor;
                    }
                }
                catch (System.Exception ex)
                {
                    // Every failure is logged and swallowed, so callers get null rather than an
                    // exception and must handle null.
                    Log.Error("Failed to retrieve last editor for " + this.FullName, ex);
                    return null;
                }
            }
        }

        /// <summary>
        /// Size of the file in bytes
        /// </summary>
        public double Size
        {
            get
            {
                // `FileInfo.Length` throws `FileNotFoundException` when the file is absent; the
                // long byte count is widened to double.
                return File.Length;
            }
        }

        public override IFolder Parent
        {
            get => new LocalFolder(this.File.Directory.FullName);
        }

        public override void Delete()
        {
            this.File.SaferDelete();
        }

        protected override StructuredPath GetNewPath(string newNodeName)
        {
            // The extension of the current path is appended to the bare new name: renaming
            // /a/report.zip to "final" gives /a/final.zip, while passing "final.zip" would give
            // /a/final.zip.zip.
            return this.File.Directory.FullName.ToStructuredPath().Combine(newNodeName + System.IO.Path.GetExtension(this.Path));
        }

        protected override void MoveTo(string newPath)
        {
            this.File.MoveTo(newPath);
        }

        public override void CopyTo(string destination)
        {
            // `FileInfo.CopyTo` without an overwrite flag throws `IOException` when the
            // destination already exists.
            this.File.CopyTo(destination);
        }

        public Stream GetFileContent()
        {
            // `FileShare.ReadWrite` lets other handles keep reading or writing the file while this
            // stream is open; the caller owns the stream and must dispose it.
            return new FileStream(this.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        }

        /// <summary>
        /// Only `LastEditor` is read from the JSON; any other properties in the entry are ignored
        /// during deserialization.
        /// </summary>
        [SerializedIn(MetadataFileName + " file inside a zip", Method.JSON, "")]
        [Legacy]
        [System.Serializable]
        private sealed class LastEditorWrapper
        {
            [SuppressMessage("ReSharper", "UnusedAutoPropertyAccessor.Local",
                Justification = "Used in JSON deserialization")]
            public string LastEditor { get; set; }
        }
    }
}
