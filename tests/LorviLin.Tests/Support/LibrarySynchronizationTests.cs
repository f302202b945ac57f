using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Microsoft.WindowsAzure.Storage;
using Microsoft.WindowsAzure.Storage.Auth;
using Microsoft.WindowsAzure.Storage.Blob;
using Xunit;

namespace LorviLin.Tests.SupportTool
{
    // Support.exe -s -d -l -k: a library folder synchronized with Azure blob storage, here the storage
    // emulator (the npm package azurite, started by the test) that the Local target points at.
    public class LibrarySynchronizationTests
    {
        const string Account = "lorvilinstore";
        const string Library = "library";
        // Where the Local target puts Azure blob storage: azurite's default address.
        const string BlobService = "http://localhost:10000/" + Account;
        static readonly string Key = Convert.ToBase64String(Encoding.ASCII.GetBytes(Guid.NewGuid().ToString("N")));

        [Fact]
        public void ASynchronizationUploadsUpdatesAndDeletesWhatChangedLocally()
        {
            var azurite = StartAzurite();
            using (var domain = new IsolatedDomain())
            {
                try
                {
                    var folder = Path.Combine(domain.Folder, "Library");
                    // Files are downloaded without the key: the container is public for reading.
                    var container = new CloudStorageAccount(new StorageCredentials(Account, Key), new Uri(BlobService), null, null, null)
                        .CreateCloudBlobClient().GetContainerReference(Library);
                    container.Create(BlobContainerPublicAccessType.Blob);
                    foreach (var name in new[] { "kept.txt", "Slides/changed.txt", "removed.txt" })
                        container.GetBlockBlobReference(name).UploadText("first " + name);
                    domain.InDomain.GenerateDistantIndex(Account, Library, Key);

                    domain.InDomain.Synchronize(Account, Library, Key, folder);
                    Assert.Equal("first Slides/changed.txt", File.ReadAllText(Path.Combine(folder, "Slides", "changed.txt")));

                    Thread.Sleep(1000);
                    File.WriteAllText(Path.Combine(folder, "Slides", "changed.txt"), "second");
                    File.WriteAllText(Path.Combine(folder, "added.txt"), "added");
                    File.Delete(Path.Combine(folder, "removed.txt"));
                    domain.InDomain.Synchronize(Account, Library, Key, folder);

                    Assert.Equal("first kept.txt", container.GetBlockBlobReference("kept.txt").DownloadText());
                    Assert.Equal("second", container.GetBlockBlobReference("Slides/changed.txt").DownloadText());
                    Assert.Equal("added", container.GetBlockBlobReference("added.txt").DownloadText());
                    Assert.False(container.GetBlockBlobReference("removed.txt").Exists());
                }
                finally
                {
                    azurite.Kill();
                }
            }
        }

        static Process StartAzurite()
        {
            var address = new Uri(BlobService);
            var info = new ProcessStartInfo("azurite-blob", "--blobHost 127.0.0.1 --blobPort " + address.Port + " --inMemoryPersistence --silent")
            {
                UseShellExecute = false,
                WorkingDirectory = Path.GetTempPath(),
            };
            info.EnvironmentVariables["AZURITE_ACCOUNTS"] = Account + ":" + Key;
            var process = Process.Start(info);
            for (var attempt = 0; attempt < 100; attempt++)
            {
                try
                {
                    using (new TcpClient("127.0.0.1", address.Port))
                        return process;
                }
                catch (SocketException)
                {
                    Thread.Sleep(100);
                }
            }
            process.Kill();
            throw new TimeoutException("azurite did not start");
        }
    }
}
