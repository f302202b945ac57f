using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviLin.Common.PathAndNameValidation;

namespace LorviLin.Common.Helpers
{
    /// <summary>
    /// A path made of segments split by a separator: a file system path (FileSystemPath) or a URL
    /// (UrlLikePath). string.ToStructuredPath() picks the kind. Two paths are equal when they are of
    /// the same kind and their normalized expanded forms are equal.
    /// </summary>
    public abstract class StructuredPath
    {
        public string PathAsString { get; }

        protected abstract char Separator { get; }

        protected StructuredPath(string path)
        {
            PathAsString = path;
        }

        public abstract bool IsSharepoint();
        public abstract INameValidator GetNameValidator();
        public abstract string GetNormalizedExpandedPath();
        public abstract bool IsValid();
        public abstract bool IsSubPathOf(StructuredPath otherPath);
        public abstract StructuredPath Combine(string relativePath);
        protected abstract StructuredPath Create(string path);
        public abstract void ShowInExplorer(bool isFolder);
        public abstract string GetUserFriendlyPath();
        public abstract IEnumerable<string> GetPathSegments();

        public StructuredPath Combine(StructuredPath relativePath)
        {
            return Combine(relativePath.PathAsString);
        }

        /// <summary>
        /// The segments as written, the trailing separator left out.
        /// </summary>
        protected string[] InnerGetPathSegments()
        {
            return PathAsString.TrimEnd(Separator).Split(Separator);
        }

        /// <summary>
        /// The last segment, outer separators ignored.
        /// </summary>
        public string FileOrFolderName => PathAsString.TrimEnd(Separator).Split(Separator).Last();

        /// <summary>
        /// The path without its last segment; a single segment has the empty path as parent.
        /// </summary>
        public StructuredPath Parent()
        {
            var trimmed = PathAsString.TrimEnd(Separator);
            var index = trimmed.LastIndexOf(Separator);
            return Create(index < 0 ? string.Empty : trimmed.Substring(0, index));
        }

        public string FileNameWithoutExtension()
        {
            return Path.GetFileNameWithoutExtension(FileOrFolderName);
        }

        public string Extension()
        {
            return Path.GetExtension(FileOrFolderName);
        }

        /// <summary>
        /// Appends text to the file name, before its extension: a\b.pptx with "cropped" gives a\bcropped.pptx.
        /// </summary>
        public StructuredPath AppendToFileName(string suffix)
        {
            return Parent().Combine(FileNameWithoutExtension() + suffix + Extension());
        }

        public StructuredPath AppendExtension(string extension)
        {
            return Create(PathAsString + extension);
        }

        /// <summary>
        /// The segments that follow basePath; throws when this path is not under it.
        /// </summary>
        public StructuredPath RelativePathFrom(StructuredPath basePath)
        {
            if (!IsSubPathOf(basePath))
            {
                throw new ArgumentException($"{PathAsString} is not under {basePath.PathAsString}");
            }
            var relativeSegments = InnerGetPathSegments().Skip(basePath.InnerGetPathSegments().Length);
            return Create(string.Join(Separator.ToString(), relativeSegments));
        }

        public override bool Equals(object obj)
        {
            return obj is StructuredPath other && other.GetType() == GetType()
                   && string.Equals(other.GetNormalizedExpandedPath(), GetNormalizedExpandedPath(), StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return GetNormalizedExpandedPath()?.ToLowerInvariant().GetHashCode() ?? 0;
        }

        public override string ToString()
        {
            return PathAsString;
        }
    }
}
