/*
 * Stores templates in one folder of an online file storage service, reached through a storage
 * wrapper and a folder wrapper. The folder wrapper is fetched lazily on first use and then shared
 * by the location label, every loader and the saver, so after a successful lookup the folder is
 * not looked up again. A loader is made for each file whose name ends with .bin. Delete and rename
 * work on paths built from the folder name, and SharePointContentTemplateSaver reuses the same
 * path builder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.OnlineFileStorage;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

// ReSharper disable once CheckNamespace

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    internal class OnlineFileStorageContentTemplateHelper : ContentTemplateHelperBase
    {
        private readonly IOnlineFileStorageWrapper _onlineFileStorageWrapper;
        /// <summary>
        /// This field is not readonly because GetTemplateFolderWrapper replaces it after a failure.
        /// </summary>
        private Lazy<IOnlineFolderWrapper> _lazyTemplateFolderWrapper;
        private readonly string _templateFolderName;

        private IOnlineFolderWrapper TemplateFolderWrapper => _lazyTemplateFolderWrapper.Value;

        public OnlineFileStorageContentTemplateHelper(
            IOnlineFileStorageWrapper onlineFileStorageWrapper, string templateFolderName)
        {
            _onlineFileStorageWrapper = onlineFileStorageWrapper;
            _templateFolderName = templateFolderName;
            _lazyTemplateFolderWrapper =
                new Lazy<IOnlineFolderWrapper>(GetTemplateFolderWrapper);
        }

        private IOnlineFolderWrapper GetTemplateFolderWrapper()
        {
            try
            {
                return _onlineFileStorageWrapper.GetFolderOrNothing(new UrlLikePath(_templateFolderName));
            }
            catch
            {
                // A Lazy<T> built from a factory caches the exception the factory threw, so
                // without a fresh instance every later access would rethrow the first failure.
                // Replacing it lets the next access retry the lookup.
                _lazyTemplateFolderWrapper = new Lazy<IOnlineFolderWrapper>(GetTemplateFolderWrapper);
                throw;
            }
        }

        protected override IContentTemplateSaver GetContentTemplateSaver(IContentTemplate template)
        {
            return new SharePointContentTemplateSaver(template,
                _onlineFileStorageWrapper,
                _templateFolderName,
                TemplateFolderWrapper);
        }

        protected override string GetTemplatesLocation()
        {
            // Reading this property forces the lazy folder lookup, so even the log line in
            // GetTemplates can trigger it.
            return $"sharepoint path {TemplateFolderWrapper.Path}";
        }

        protected override IEnumerable<IContentTemplateLoader> GetContentTemplateLoaders()
        {
            return TemplateFolderWrapper
                .Files()
                .Where(fileWrapper => fileWrapper.Name.EndsWith(".bin"))
                .Select(f => new SharePointContentTemplateLoader(f, TemplateFolderWrapper));
        }

        protected override void RenameFormatFileIfExists(string formatName, string templateExtension, string newName)
        {
            // The second argument is only the new file name, such as "Renamed.json", not a full
            // path.
            _onlineFileStorageWrapper.RenameFileIfExists(
                GetUrlLikePathInTemplateFolder(formatName, templateExtension),
                $"{newName}{templateExtension}");
        }

        protected override void DeleteTemplateFileIfExists(string templateName, string templateExtension)
        {
            _onlineFileStorageWrapper.DeleteFileIfExists(
                GetUrlLikePathInTemplateFolder(templateName, templateExtension));
        }

        private UrlLikePath GetUrlLikePathInTemplateFolder(string fileName, string extention) =>
            GetUrlLikePathInTemplateFolder(_templateFolderName, fileName, extention);

        internal static UrlLikePath GetUrlLikePathInTemplateFolder(string templateFolderName, string fileName, string extention)
        {
            return new UrlLikePath(new UrlLikePath(templateFolderName).Combine(fileName + extention).PathAsString);
        }
    }
}
