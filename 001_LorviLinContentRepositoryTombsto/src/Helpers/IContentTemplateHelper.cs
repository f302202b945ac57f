using System.Collections.Generic;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    /// <summary>
    /// Lists, saves, deletes and renames the templates of a source.
    /// </summary>
    public interface IContentTemplateHelper
    {
        IEnumerable<IContentTemplate> GetTemplates();
        void SaveContentTemplate(IContentTemplate template, bool onlyShapeDataFile);
        void DeleteTemplate(string templateName);
        void RenameFormat(string formatName, string newName);
    }
}
