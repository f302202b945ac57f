namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// File extensions, without their dot, as MimeTypesHelper takes them.
    /// </summary>
    public static class CommonExtensions
    {
        public const string Json = "json";
        public const string Png = "png";
    }
}
