/*
 * Writes a template to the local templates folder as three files named after the template: the
 * shape as .bin, the additional data as .json and the script as .js.
 */
using System.IO;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public class LocalContentTemplateSaver : ContentTemplateSaverBase
    {
        private readonly string _templatesFolder;

        public LocalContentTemplateSaver(IContentTemplate template, string templatesFolder) : base(template)
        {
            _templatesFolder = templatesFolder;
        }

        protected override void PrepareSave() { }

        protected override void SaveShape()
        {
            var path = GetFileFullPath(".bin");
            var data = Template.GetShapeData();

            // FileMode.Create truncates an existing file before writing, so a shorter new shape
            // leaves no old bytes behind.
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                fs.Write(data, 0, data.Length);
            }
        }

        protected override void SaveAdditionalData()
        {
            // Always writes .json, which the loader prefers over .txt, so a saved template is read
            // back from this file.
            var jsonPath = GetFileFullPath(".json");
            var serializedAdditionalData = GetSerializedAdditionalData(Template);
            
            File.WriteAllText(jsonPath, serializedAdditionalData);
        }

        protected override void SaveScript()
        {
            File.WriteAllText(GetFileFullPath(".js"), Template.Script);
        }

        private string GetFileFullPath(string extension) => 
            LocalContentTemplateHelper.GetFileFullPath(_templatesFolder, Template.Name, extension);
    }
}
