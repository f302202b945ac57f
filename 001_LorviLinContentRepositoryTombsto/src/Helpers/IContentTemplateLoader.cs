using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public interface IContentTemplateLoader
    {
        IContentTemplate GetContentTemplate();
    }
}
