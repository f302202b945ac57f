/*
 * Stores templates as files in one local folder. Each template is a .bin file plus optional .json,
 * .txt and .js files that share its base name. Reading creates the folder if it is missing and
 * makes one loader per .bin file. Saving goes to LocalContentTemplateSaver with the same folder.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LorviLin.Common.FileIO;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    internal class LocalContentTemplateHelper : ContentTemplateHelperBase
    {
        private readonly string _templatesFolder;

        public LocalContentTemplateHelper(string templatesFolder)
        {
            _templatesFolder = templatesFolder;
        }

        protected override string GetTemplatesLocation()
        {
            return $"folder {_templatesFolder}";
        }

        protected override IEnumerable<IContentTemplateLoader> GetContentTemplateLoaders()
        {
            var templatesFolderInfo = new DirectoryInfo(_templatesFolder);

            if (!templatesFolderInfo.Exists)
            {
                // Creating the folder here lets a first read on a new location return no templates
                // instead of throwing.
                templatesFolderInfo.Create();
            }
            
            return templatesFolderInfo.EnumerateFiles("*.bin")
                .Select(f => new LocalContentTemplateLoader(f));
        }

        protected override IContentTemplateSaver GetContentTemplateSaver(Tombstone.TombstoneModel.IContentTemplate template)
        {
            return new LocalContentTemplateSaver(template, _templatesFolder);
        }

        protected override void DeleteTemplateFileIfExists(string templateName, string templateExtension)
        {
            FileDeleter.SaferDelete(GetFileFullPath(templateName, templateExtension));
        }

        protected override void RenameFormatFileIfExists(string formatName, string templateExtension, string newName)
        {
            var source = GetFileFullPath(formatName, templateExtension);
            var target = GetFileFullPath(newName, templateExtension);

            // A missing extension is skipped. File.Move throws if a file with the new name already
            // exists.
            if (File.Exists(source))
            {
                File.Move(source, target);
            }
        }

        private string GetFileFullPath(string fileName, string extension) => GetFileFullPath(_templatesFolder, fileName, extension);

        /// <summary>
        /// Shared with LocalContentTemplateSaver so both build file names the same way. For
        /// example, folder "templates", name "Agenda" and ".bin" give templates/Agenda.bin, using
        /// the platform separator.
        /// </summary>
        internal static string GetFileFullPath(string folderPath, string fileName, string extension) => Path.Combine(folderPath, fileName + extension);
    }
}
