using LorviLin.Common.Exceptions;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.PathAndNameValidation;
using LorviLin.Common.SharePoint.DocumentLibrary;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class PathTests
    {
        [Fact]
        public void AnAddressIsAUrlAndAnythingElseAFileSystemPath()
        {
            Assert.IsType<UrlLikePath>("https://host.sharepoint.com/sites/team/Docs".ToStructuredPath());
            Assert.IsType<FileSystemPath>(@"C:\Users\me\Docs".ToStructuredPath());
            Assert.Equal(PathType.SharePoint, PathHelper.ResolvePathType("https://host.sharepoint.com/sites/team/Docs"));
            Assert.Equal(PathType.SharePointOnPremises, PathHelper.ResolvePathType("http://intranet/sites/team/Docs"));
            Assert.Equal(PathType.UNC, PathHelper.ResolvePathType(@"\\server\share"));
        }

        [Fact]
        public void SegmentsOfAUrlAreCombinedSplitAndComparedWithoutCase()
        {
            var library = "https://host/sites/team/Docs".ToStructuredPath();
            var file = library.Combine("Folder/Deck%20one.pptx");

            Assert.Equal("https://host/sites/team/Docs/Folder/Deck one.pptx", file.PathAsString);
            Assert.Equal("Deck one.pptx", file.FileOrFolderName);
            Assert.Equal(".pptx", file.Extension());
            Assert.Equal("Folder/Deck one.pptx", file.RelativePathFrom(library).PathAsString);
            Assert.Equal("https://host/sites/team/Docs/Folder/Deck onecropped.pptx", file.AppendToFileName("cropped").PathAsString);
            Assert.Equal("https://HOST/sites/team/docs/".ToStructuredPath(), library);
            Assert.True(file.IsSubPathOf(library));
            Assert.False(library.IsSubPathOf(file));
            Assert.Throws<System.ArgumentException>(() => library.RelativePathFrom(file));
        }

        [Fact]
        public void AFolderIsUnderAnotherOnlyForWholeSegments()
        {
            Assert.True(@"c:\ab\c".ToStructuredPath().IsSubPathOf(@"C:\AB".ToStructuredPath()));
            Assert.False(@"c:\abc".ToStructuredPath().IsSubPathOf(@"c:\ab".ToStructuredPath()));
            Assert.False(@"c:\ab".ToStructuredPath().IsSubPathOf("https://host/ab".ToStructuredPath()));
        }

        [Fact]
        public void ASharePointAddressGivesItsSiteAndLibrary()
        {
            var parser = new SharePointUrlParser("https://contoso.sharepoint.com/sites/Team/Shared%20Documents/Decks/a.pptx");
            Assert.Equal("https://contoso.sharepoint.com/sites/Team", parser.GetSiteCollectionUrl());
            Assert.Equal("Shared Documents", parser.GetLibraryName());
            Assert.True(parser.IsSharepointClassicUrl());
            Assert.Equal("Decks/a.pptx", new SharePointUrlParser("https://contoso-my.sharepoint.com/personal/me_contoso_com/Documents/Decks/a.pptx").GetRelativePersonalFilePath());
            Assert.False(new SharePointUrlParser("https://store.blob.core.windows.net/lib").IsSharepointUrl());
        }

        [Fact]
        public void NamesAreCheckedForWindowsAndSharePoint()
        {
            Assert.True(new FileSystemNameValidator().Validate("Deck #1.pptx").IsValid);
            Assert.Equal(NameValidity.ContainsInvalidCharacters, new FileSystemNameValidator().Validate("a:b").Validity);
            Assert.Equal(NameValidity.IsReservedName, new FileSystemNameValidator().Validate("con.txt").Validity);
            Assert.Equal(NameValidity.EndsWithFullStop, new FileSystemNameValidator().Validate("deck.").Validity);
            Assert.Equal(NameValidity.Empty, new FileSystemNameValidator().Validate(" ").Validity);
            Assert.False(new FileSystemNameValidator().ValidateForExcelInvalidCharacters("[1].xlsx").IsValid);
            Assert.Throws<ErrorMessageException>(() => "https://host/sites/team/Docs".GetNameValidator().ThrowIfInvalid("Deck #1.pptx"));
        }
    }
}
