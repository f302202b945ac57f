namespace LorviLin.Common.Network.WebRequest
{
    /// <summary>
    /// An interceptor that authenticates the requests (anonymous, NTLM, bearer token...).
    /// </summary>
    public interface IAuthenticator : IHttpInterceptor
    {
    }
}
