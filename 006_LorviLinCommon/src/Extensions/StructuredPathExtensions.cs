using System;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.Extensions
{
    public static class StructuredPathExtensions
    {
        /// <summary>
        /// An http(s) address gives a UrlLikePath, anything else a FileSystemPath.
        /// </summary>
        public static StructuredPath ToStructuredPath(this string path)
        {
            return PathHelper.IsHttpOrHttps(path) ? (StructuredPath)new UrlLikePath(path) : new FileSystemPath(path);
        }

        /// <summary>
        /// The path as a UrlLikePath: itself when it is one, else a UrlLikePath of the same text.
        /// </summary>
        public static UrlLikePath AsUrlLikePath(this StructuredPath path)
        {
            return path as UrlLikePath ?? new UrlLikePath(path.PathAsString);
        }

        public static UrlLikePath ToUrlLikePath(this Uri uri)
        {
            return new UrlLikePath(uri.AbsoluteUri);
        }
    }
}
