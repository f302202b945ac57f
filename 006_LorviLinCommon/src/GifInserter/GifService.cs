/*
 * Finds a GIF through the Giphy API and saves it to a temporary file, returning that file's path.
 * GetGif first tries a one-result search for the query. If the query is empty or the search finds
 * nothing, it asks for a random G-rated image tagged "cat" instead. The chosen URL then goes to
 * DownloadToFile. Both lookups block on the HTTP calls, so GetGif is synchronous. The responses
 * are parsed with DataContractJsonSerializer into the nested private contract classes.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.GifInserter
{
    public class GifService
    {
        private const string API_KEY = "YOUR_GIPHY_API_KEY";

        public string GetGif(string query)
        {
            // One client serves both the search and the random lookup, and it is disposed when
            // GetGif returns.
            using var client = new HttpClient();
            var getImageResult = TryGetSearchImage(client, query, out var imageUrl) ? imageUrl : GetRandomImage(client);
            return DownloadToFile(getImageResult);
        }

        private static string GetRandomImage(HttpClient client)
        {
            // Only data.image_url is read from this response, through GiphyRandomResponse and
            // Mp4Link.
            var randomUrl = $"https://api.giphy.com/v1/gifs/random?api_key={API_KEY}&tag=cat&rating=G";
            var response = AsyncHelper.RunAsyncMethodOnThreadpoolAndGetResult(() => client.GetAsync(randomUrl));
            var data = AsyncHelper.RunAsyncMethodOnThreadpoolAndGetResult(() => response.Content.ReadAsStringAsync());
            using var ms = new MemoryStream(Encoding.UTF8.GetBytes(data));
            var serializer = new DataContractJsonSerializer(typeof(GiphyRandomResponse));
            return (serializer.ReadObject(ms) as GiphyRandomResponse)?.data.image_url;
        }

        /// <summary>
        /// Returns true only when the search yields at least one entry; imageUrl is then that
        /// entry's original-size URL, and otherwise it stays empty.
        /// </summary>
        private bool TryGetSearchImage(HttpClient client, string query, out string imageUrl)
        {
            imageUrl = "";
            // An empty query skips the request entirely, so GetGif goes straight to the random
            // image.
            if (query == "")
            {
                return false;
            }
            // The query is URL-encoded so spaces and symbols survive in the query string; limit=1
            // asks for a single result.
            var url = $"https://api.giphy.com/v1/gifs/search?api_key={API_KEY}&q={WebUtility.UrlEncode(query)}&limit=1&offset=0&rating=G&lang=en";
            var data = client.GetAsync(url).Result.Content.ReadAsStringAsync().Result;
            using var ms = new MemoryStream(Encoding.UTF8.GetBytes(data));
            var serializer = new DataContractJsonSerializer(typeof(GiphySearchResponse));
            var imageData = (serializer.ReadObject(ms) as GiphySearchResponse)?.data;
            // A missing data array and an empty one both count as no match.
            if (imageData != null && imageData.Any())
            {
                imageUrl = imageData.Single().images.original.url;
                return true;
            }

            return false;
        }

        private static string DownloadToFile(string uri)
        {
            var wc = new WebDownloading();
            // A fresh GUID name gives each call its own file, so earlier downloads are never
            // overwritten; this method does not delete the file.
            var tempPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".gif");
            wc.DownloadFile(new Uri(uri), tempPath);
            return tempPath;
        }

        /// <summary>
        /// DataContractJsonSerializer matches member names to JSON keys exactly, so lowercase names
        /// such as data, image_url and url must stay as they are unless a DataMember Name is given.
        /// </summary>
        [DataContract]
        private sealed class GiphyRandomResponse
        {
            [DataMember]
            public Mp4Link data { get; set; }
        }

        [DataContract]
        private sealed class Mp4Link
        {
            [DataMember]
            public string image_url { get; set; }
        }

        [DataContract]
        private sealed class GiphySearchResponse
        {
            [DataMember]
            public GiphySearchData[] data { get; set; }
        }

        [DataContract]
        private sealed class GiphySearchData
        {
            [DataMember]
            public GiphyImages images { get; set; }
        }

        [DataContract]
        private sealed class GiphyImages
        {
            [DataMember]
            public GiphyLink original { get; set; }
        }

        [DataContract]
        private sealed class GiphyLink
        {
            [DataMember]
            public string url { get; set; }
        }
    }
}
