namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    public interface IContentTemplateSaver
    {
        void Save(bool onlyShapeDataFile);
    }
}
