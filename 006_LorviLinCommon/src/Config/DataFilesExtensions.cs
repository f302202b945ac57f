namespace LorviLin.Common.Config
{
    public static class DataFilesExtensions
    {
        /// <summary>
        /// The extension with its dot, as file names and Path.GetExtension carry it.
        /// </summary>
        public static string GetExtension(string extensionWithoutDot)
        {
            return "." + extensionWithoutDot;
        }
    }
}
