// Stand-in for the SharePoint client library (not served): the client context. Changes are made at once
// on the local folder; ExecuteQuery checks that what was loaded exists, as the server would.
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Net;

namespace Microsoft.SharePoint.Client
{
    public enum ClientAuthenticationMode
    {
        Default,
        FormsAuthentication,
        Anonymous
    }

    public abstract class ClientObject
    {
        internal ClientObject(ClientContext context)
        {
            Context = context;
        }

        internal ClientContext Context { get; }

        /// <summary>
        /// Throws ServerException when the object does not exist on the server.
        /// </summary>
        internal virtual void CheckExists()
        {
        }
    }

    public class ClientResult<T>
    {
        internal ClientResult(T value)
        {
            Value = value;
        }

        public T Value { get; }
    }

    public class WebRequestExecutor
    {
        public WebHeaderCollection RequestHeaders { get; } = new WebHeaderCollection();
    }

    public class WebRequestEventArgs : EventArgs
    {
        internal WebRequestEventArgs(WebRequestExecutor executor)
        {
            WebRequestExecutor = executor;
        }

        public WebRequestExecutor WebRequestExecutor { get; }
    }

    public class ClientContext : IDisposable
    {
        private readonly List<ClientObject> _loaded = new List<ClientObject>();

        public ClientContext(string webFullUrl)
        {
            var uri = new Uri(webFullUrl);
            Url = webFullUrl.TrimEnd('/');
            Host = uri.Host;
            Web = new Web(this, LocalStore.ToServerRelativeUrl(webFullUrl));
        }

        public string Url { get; }
        internal string Host { get; }
        public Web Web { get; }
        public int RequestTimeout { get; set; } = 180000;
        public ClientAuthenticationMode AuthenticationMode { get; set; }
        public ICredentials Credentials { get; set; }

        /// <summary>
        /// Raised before each query, so that callers can add headers (an access token, a user agent).
        /// </summary>
        public event EventHandler<WebRequestEventArgs> ExecutingWebRequest;

        public void Load<T>(T clientObject, params Expression<Func<T, object>>[] retrievals) where T : ClientObject
        {
            _loaded.Add(clientObject);
        }

        public void ExecuteQuery()
        {
            var executor = new WebRequestExecutor();
            ExecutingWebRequest?.Invoke(this, new WebRequestEventArgs(executor));
            var loaded = _loaded.ToArray();
            _loaded.Clear();
            foreach (var clientObject in loaded)
            {
                clientObject.CheckExists();
            }
        }

        public void Dispose()
        {
        }
    }

    public class ServerException : Exception
    {
        public ServerException(string message, string serverErrorTypeName) : base(message)
        {
            ServerErrorTypeName = serverErrorTypeName;
        }

        public string ServerErrorTypeName { get; }

        internal static ServerException NotFound(string serverRelativeUrl)
        {
            return new ServerException($"File Not Found: {serverRelativeUrl}", typeof(System.IO.FileNotFoundException).FullName);
        }
    }

    public class ServerUnauthorizedAccessException : ServerException
    {
        public ServerUnauthorizedAccessException(string message) : base(message, typeof(UnauthorizedAccessException).FullName)
        {
        }
    }

    public class PropertyOrFieldNotInitializedException : InvalidOperationException
    {
    }
}
