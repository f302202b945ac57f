using System;
using System.IO;
using System.Linq;
using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.FileOrFolder;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class FileOrFolderTests : IDisposable
    {
        private readonly DirectoryInfo _folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()));

        public void Dispose()
        {
            _folder.Delete(true);
        }

        private string Write(string relativePath, string content)
        {
            var path = Path.Combine(_folder.FullName, relativePath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, content);
            return path;
        }

        [Fact]
        public void ALocalFileIsRenamedInItsFolderKeepingItsExtensionUnlessTheNameIsTaken()
        {
            var deck = new LocalFile(Write("Deck.pptx", "deck"));
            Write("Taken.pptx", "other");

            var renamed = deck.RenameNode("Final");

            Assert.Equal(Path.Combine(_folder.FullName, "Final.pptx"), renamed.PathAsString);
            Assert.Equal("deck", File.ReadAllText(renamed.PathAsString));
            Assert.Throws<ErrorMessageException>(() => new LocalFile(renamed.PathAsString).RenameNode("Taken"));
            Assert.True(File.Exists(renamed.PathAsString));
        }

        [Fact]
        public void ALocalFolderListsAndCopiesItsContent()
        {
            Write(@"Lib/a.pptx", "a");
            Write(@"Lib/Sub/b.pptx", "b");
            var library = new LocalFolder(Path.Combine(_folder.FullName, "Lib"));

            Assert.Equal(new[] { "a.pptx" }, library.EnumerateFiles("*.pptx").Select(f => f.Name));
            Assert.Equal(new[] { "Sub" }, library.EnumerateFolders("*").Select(f => f.Name));
            Assert.True(library.HasWriteAccess());

            library.CopyTo(Path.Combine(_folder.FullName, "Copy"));
            Assert.Equal("b", File.ReadAllText(Path.Combine(_folder.FullName, "Copy", "Sub", "b.pptx")));

            new DirectoryInfo(library.FullName).SaferDeleteContent();
            Assert.Empty(Directory.EnumerateFileSystemEntries(library.FullName));
        }
    }
}
