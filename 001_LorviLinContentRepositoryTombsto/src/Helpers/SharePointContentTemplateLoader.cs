/*
 * Reads one template from the online template folder. It takes the name and content from the
 * template's .bin file wrapper and finds companion files by exact name in the same folder.
 */
using System.Linq;
using LorviLin.Common.OnlineFileStorage;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public class SharePointContentTemplateLoader : ContentTemplateLoaderBase
    {
        private readonly IOnlineFileWrapper _fileWrapper;
        private readonly IOnlineFolderWrapper _templateFolderWrapper;

        public SharePointContentTemplateLoader(
            IOnlineFileWrapper fileWrapper,
            IOnlineFolderWrapper templateFolderWrapper)
        {
            _fileWrapper = fileWrapper;
            _templateFolderWrapper = templateFolderWrapper;
        }

        protected override string GetTemplateNameWithExtension()
        {
            return _fileWrapper.Name;
        }

        protected override byte[] GetTemplateContent()
        {
            return _fileWrapper.GetFileBinaryContent();
        }

        protected override string GetAdditionalDataJson()
        {
            // Prefers the .json file and falls back to .txt. If neither exists, null marks the
            // additional data as missing.
            var file = GetFileWrapper(TemplateName, ".json") ?? GetFileWrapper(TemplateName, ".txt");

            return file?.GetFileContent();
        }

        protected override string GetTemplateScript()
        {
            return GetFileWrapper(TemplateName, ".js")?.GetFileContent();
        }

        private IOnlineFileWrapper GetFileWrapper(string name, string extension)
        {
            // Lists the folder again on each call and matches the full name exactly, so "Agenda"
            // with ".js" finds only Agenda.js.
            return _templateFolderWrapper
                .Files()
                .FirstOrDefault(f => f.Name == name + extension);
        }
    }
}
