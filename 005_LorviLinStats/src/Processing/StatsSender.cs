/*
 * Uploads a group of stats files as one multipart POST and turns the reply into the list of file
 * names the server accepted. The email, client code, tracking flag, each file name and each file
 * body are all encrypted before being added to the form. Each file is checked to deserialize as
 * SessionStats before it is sent; a file that fails is logged and left out of the form rather than
 * failing the whole request. The reply must be HTTP 200, and the returned names are decrypted with
 * the same helper that encrypted them.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using LorviLin.Common.Config;
using LorviLin.Common.FileIO;
using LorviLin.Common.Logging;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Stats.Tracking;
using Tools.Licensing;

namespace LorviLin.Stats.Processing
{
    public class StatsSender : IStatsSender
    {
        /// <summary>
        /// Five-minute HTTP timeout for each group's request.
        /// </summary>
        private static readonly TimeSpan SendTimeout = TimeSpan.FromMinutes(5);

        private readonly string _email;
        private readonly string _clientCode;
        private readonly bool _trackingDeactivated;

        public StatsSender(string mail, string clientCode, bool trackingDeactivated)
        {
            _email = mail;
            _clientCode = clientCode;
            _trackingDeactivated = trackingDeactivated;
        }

        /// <summary>
        /// The request is sent first, and only then is the reply parsed. Exceptions from either
        /// step reach StatsProcessor, which logs them.
        /// </summary>
        public async Task<IList<string>> SendStatsAsync(IList<FileInfo> statsFilesToSend)
        {
            var httpResponseMessage = await SendAsync(statsFilesToSend, _email, _clientCode, _trackingDeactivated);

            return await GetProcessedFileNamesAsync(httpResponseMessage);
        }

        private static async Task<HttpResponseMessage> SendAsync(IEnumerable<FileInfo> files, string email, string clientCode, bool trackingDeactivated)
        {
            Log.Info("Sending statistics to server");

            var content = GetContentToSend(files, email, clientCode, trackingDeactivated);

            var httpClient = new HttpClientWrapper();
            httpClient.SetTimeout(SendTimeout);

            return await httpClient.DoPostRequestAsync(EndPoints.StatisticsSaveAddress, content);
        }

        /// <summary>
        /// Only status 200 counts as success; any other code, including other 2xx codes, throws, so
        /// nothing in the group is deleted.
        /// </summary>
        private static async Task<IList<string>> GetProcessedFileNamesAsync(HttpResponseMessage responseMessage)
        {
            if (responseMessage.StatusCode != HttpStatusCode.OK)
            {
                throw new Exception("Error sending stats to server: " + responseMessage.ReasonPhrase);
            }

            var response = await responseMessage.Content.ReadAsStringAsync();
            var result = JsonConvert.DeserializeObject<StatsCollectionApiResponse>(response);

            if (result.Message != null)
            {
                Log.Info("Saving stats responded with the following message: " + result.Message);
            }

            // The server returns the names encrypted; after decryption they are plain names that
            // StatsFilesDeleter resolves against the stats folder.
            var processedFiles = result.ProcessedFiles
                .Select(encryptedFilename => AesDecrypt(encryptedFilename))
                .ToList();

            Log.Info("Statistics sent to server. The following files were received successfully: " + string.Join(",", processedFiles));

            return processedFiles;
        }

        /// <summary>
        /// Email and client code are required and throw when blank. Under StatsProcessor that
        /// failure is caught, so every group fails and its files stay on disk.
        /// </summary>
        public static MultipartFormDataContent GetContentToSend(IEnumerable<FileInfo> files, string email, string clientCode, bool trackingDeactivated)
        {
            if (string.IsNullOrWhiteSpace(email))
            {
                throw new ArgumentException("mail can't be null or whitespace", nameof(email));
            }
            if (string.IsNullOrWhiteSpace(clientCode))
            {
                throw new ArgumentException("client code can't be null or whitespace", nameof(clientCode));
            }

            // The tracking flag is sent as bool.ToString(), which gives "True" or "False",
            // encrypted like the other fields.
            var content = new MultipartFormDataContent
            {
                { new StringContent(AesEncrypt(email)), "email" },
                { new StringContent(AesEncrypt(clientCode)), "clientCode" },
                { new StringContent(AesEncrypt(trackingDeactivated.ToString())), "trackingDeactivated" }
            };

            // Every file is added under the same form field, "files", with its encrypted name as
            // the part's file name.
            foreach (var file in files)
            {
                try
                {
                    content.Add(
                        GetEncryptedFileContent(file.FullName),
                        "files",
                        AesEncrypt(file.Name));
                }
                catch (Exception e)
                {
                    // A file that cannot be read or validated is left out of this request. If
                    // every file fails, the POST still goes out with only the three fields.
                    Log.Info("Could not send stats file " + file.Name, e);
                }
            }

            return content;
        }

        /// <summary>
        /// Reads the file as text, checks that it parses, encrypts the text, then sends the
        /// encrypted string's UTF-8 bytes as an octet-stream part.
        /// </summary>
        private static StreamContent GetEncryptedFileContent(string filepath)
        {
            var unencryptedContent = GetFileContent(filepath);

            AssertFileContentIsReadable(filepath, unencryptedContent);

            var encryptedData = AesEncrypt(unencryptedContent);
            
            var memoryStream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(encryptedData));

            return new StreamContent(memoryStream) { Headers = { ContentType = MediaTypeHeaderValue.Parse("application/octet-stream") } };
        }

        /// <summary>
        /// Rejects content that does not deserialize to a non-null SessionStats, or that consists
        /// only of NUL and newline characters. The error is logged and then rethrown with its
        /// original stack to GetContentToSend.
        /// </summary>
        private static void AssertFileContentIsReadable(string filepath, string unencryptedContent)
        {
            try
            {
                if(JsonConvert.DeserializeObject<SessionStats>(unencryptedContent) == null)
                {
                    throw new System.Runtime.Serialization.SerializationException("Serialization returns nothing");
                }
                if (unencryptedContent.All(c => c == '\0' || c == '\n'))
                {
                    throw new FileFormatException("File content only contains '\\0'");
                }
            }
            catch (Exception e)
            {
                Log.Info($"Could not deserialize stat file {filepath} content", e);
                throw;
            }
        }

        private static string GetFileContent(string filepath)
        {
            using (var fs = SafeFileStream.GetSafeFileStream(filepath, mode: FileMode.Open, access: FileAccess.Read))
            using (var reader = new StreamReader(fs))
            {
                return reader.ReadToEnd();
            }
        }

        private static string AesEncrypt(string data)
        {
            return StringEncryption<System.Security.Cryptography.AesManaged>.Encrypt(data);
        }

        private static string AesDecrypt(string data)
        {
            return StringEncryption<System.Security.Cryptography.AesManaged>.Decrypt(data);
        }
    }
}
