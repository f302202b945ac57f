/*
 * Reads one template from local disk. It starts from the template's .bin file and finds the
 * companion files by swapping the extension on the same path.
 */
using System.IO;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public class LocalContentTemplateLoader : ContentTemplateLoaderBase
    {
        private readonly FileInfo _fileInfo;

        public LocalContentTemplateLoader(FileInfo fileInfo)
        {
            _fileInfo = fileInfo;
        }

        protected override string GetTemplateNameWithExtension()
        {
            return _fileInfo.Name;
        }

        protected override byte[] GetTemplateContent()
        {
            // Reads the whole shape file into memory; the base class then base64-encodes it.
            return File.ReadAllBytes(_fileInfo.FullName);
        }

        protected override string GetAdditionalDataJson()
        {
            var additionalDataFile = GetTemplateAdditionalDataFile();
            if (!additionalDataFile.Exists)
            {
                return null;
            }

            return File.ReadAllText(additionalDataFile.FullName);
        }

        private FileInfo GetTemplateAdditionalDataFile()
        {
            // ".json" wins when both files exist. If neither exists, the .txt FileInfo is
            // returned, and its Exists check in GetAdditionalDataJson yields null.
            var jsonFile = new FileInfo(Path.ChangeExtension(_fileInfo.FullName, ".json"));
            var txtFile = new FileInfo(Path.ChangeExtension(_fileInfo.FullName, ".txt"));

            return jsonFile.Exists ? jsonFile : txtFile;
        }

        protected override string GetTemplateScript()
        {
            // For templates/Agenda.bin this looks for templates/Agenda.js.
            var scriptFile = new FileInfo(Path.ChangeExtension(_fileInfo.FullName, ".js"));
            if (!scriptFile.Exists)
            {
                return null;
            }

            return File.ReadAllText(scriptFile.FullName);
        }

    }
}
