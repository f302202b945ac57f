/*
 * Writes a template into the online template folder, uploading each file under a .tmp name and
 * then renaming it to its final name. PrepareSave runs first in every save and deletes every .tmp
 * file in the folder, whichever template it belongs to, so leftovers from an interrupted save are
 * cleared before new uploads. Shape bytes and text content are wrapped in streams, which are
 * disposed once the upload and rename finish.
 */
using System.IO;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public class SharePointContentTemplateSaver : ContentTemplateSaverBase
    {
        private readonly IOnlineFileStorageWrapper _onlineFileStorageWrapper;
        private readonly string _templateFolderName;
        private readonly IOnlineFolderWrapper _templateFolderWrapper;

        private const string TmpFileExtension = ".tmp";

        public SharePointContentTemplateSaver(IContentTemplate template,
            IOnlineFileStorageWrapper onlineFileStorageWrapper,
            string templateFolderName,
            IOnlineFolderWrapper templateFolderWrapper) : base(template)
        {
            _onlineFileStorageWrapper = onlineFileStorageWrapper;
            _templateFolderName = templateFolderName;
            _templateFolderWrapper = templateFolderWrapper;
        }

        protected override void PrepareSave()
        {
            CleanTmpFilesIfAny();
        }

        protected override void SaveShape()
        {
            using (var stream =
                new MemoryStream(Template.GetShapeData()))
            {
                CreateOrReplaceFile(GetUrlLikePathInTemplateFolder(".bin"), stream);
            }
        }

        protected override void SaveAdditionalData()
        {
            var serializedAdditionalData = GetSerializedAdditionalData(Template);
            // Written as .json, which SharePointContentTemplateLoader looks for before .txt.
            CreateOrReplaceTextFile(GetUrlLikePathInTemplateFolder(".json"), serializedAdditionalData);
        }

        protected override void SaveScript()
        {
            CreateOrReplaceTextFile(GetUrlLikePathInTemplateFolder(".js"), Template.Script);
        }

        private void CleanTmpFilesIfAny()
        {
            foreach (var file in _templateFolderWrapper
                .Files()
                .Where(f => f.Name.EndsWith(TmpFileExtension)))
            {
                file.Delete();
            }
        }

        private void CreateOrReplaceFile(StructuredPath relativePath, Stream stream)
        {
            // we upload a temporary file to avoid locks
            var temporaryRelativePath = new UrlLikePath(relativePath.PathAsString + TmpFileExtension);
            // Uploads to the final path with ".tmp" appended, so a target ending in Agenda.bin is
            // first written as Agenda.bin.tmp.
            _onlineFileStorageWrapper.UploadFile(temporaryRelativePath, stream);
            // The uploaded file is looked up again and renamed to relativePath.FileOrFolderName,
            // which gives it its final name.
            _onlineFileStorageWrapper.GetFileOrNothing(temporaryRelativePath)
                .Rename(relativePath.FileOrFolderName);
        }

        private UrlLikePath GetUrlLikePathInTemplateFolder(string extention) => 
            OnlineFileStorageContentTemplateHelper.GetUrlLikePathInTemplateFolder(_templateFolderName, Template.Name, extention);

        private void CreateOrReplaceTextFile(StructuredPath path, string fileContent)
        {
            // The stream comes from the ToStream extension and is disposed only after
            // CreateOrReplaceFile returns.
            using (Stream stream = fileContent.ToStream())
            {
                CreateOrReplaceFile(path, stream);
            }
        }
    }
}
