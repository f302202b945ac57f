/*
 * Downloads files or raw bytes through WebClient. Each call creates its own client, set to the
 * system default proxy with the current user's network credentials, and disposes it when done.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Threading.Tasks;

namespace LorviLin.Common
{
    public class WebDownloading
    {
        private static WebClient CreateClient()
        {
            var client = new WebClient();

            // Apply proxy and proxy credentials.
            client.Proxy = WebRequest.DefaultWebProxy;
            // The credentials are set on the proxy object, so they are offered to the proxy rather
            // than to the target server.
            client.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;

            return client;
        }

        public async Task LaunchFileDownloadAsync(Uri address, string fileName, DownloadProgressChangedEventHandler progressChangedCallback,
            AsyncCompletedEventHandler completionCallback)
        {
            using (var client = CreateClient())
            {
                try
                {
                    // The handlers are attached before the download starts so that no progress or
                    // completion event is missed. The finally block removes them whether the
                    // download succeeds or throws.
                    client.DownloadProgressChanged += progressChangedCallback;
                    client.DownloadFileCompleted += completionCallback;

                    // A failed or cancelled download rethrows here, after which the finally block
                    // and the disposal still run.
                    await client.DownloadFileTaskAsync(address, fileName);
                }
                finally
                {
                    client.DownloadProgressChanged -= progressChangedCallback;
                    client.DownloadFileCompleted -= completionCallback;
                }
            }
        }

        public void DownloadFile(Uri address, string fileName)
        {
            using (var client = CreateClient())
            {
                // Blocks until the file is written, and errors are thrown to the caller.
                client.DownloadFile(address, fileName);
            }
        }

        public byte[] DownloadData(string address)
        {
            using (var client = CreateClient())
            {
                // The whole response body is held in memory as one array.
                return client.DownloadData(address);
            }
        }
    }
}
