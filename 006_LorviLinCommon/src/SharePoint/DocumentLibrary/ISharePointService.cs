namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    public interface ISharePointService
    {
        SharePointContextFactory SharePointContextFactory { get; }
    }
}
