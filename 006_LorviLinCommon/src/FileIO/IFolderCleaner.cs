namespace LorviLin.Common.FileIO
{
    public interface IFolderCleaner
    {
        void Clean();
    }
}
