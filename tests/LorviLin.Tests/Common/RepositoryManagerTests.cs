using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using LorviLin.Common.RepositoryManagement;
using Xunit;

namespace LorviLin.Tests.Common
{
    // The integrators' customization: a config (branch) is saved, published to the remote and its
    // pending changes listed and discarded, through the git command line.
    public class RepositoryManagerTests : IDisposable
    {
        private readonly string root = Path.Combine(Path.GetTempPath(), "repo-" + Guid.NewGuid().ToString("N"));
        private readonly string work;

        public RepositoryManagerTests()
        {
            var remote = Path.Combine(root, "remote.git");
            work = Path.Combine(root, "work");
            Directory.CreateDirectory(remote);
            Run(remote, "init --bare -b main");
            Run(root, $"clone \"{remote}\" work");
            Run(work, "config user.email test@localhost");
            Run(work, "config user.name Test");
            File.WriteAllText(Path.Combine(work, "settings.xml"), "<a/>");
            Run(work, "add --all");
            Run(work, "commit -m first");
            Run(work, "push origin HEAD:main");
        }

        public void Dispose()
        {
            foreach (var file in Directory.GetFiles(root, "*", SearchOption.AllDirectories)) File.SetAttributes(file, FileAttributes.Normal);
            Directory.Delete(root, true);
        }

        [Fact]
        public void A_new_config_is_saved_published_and_its_changes_listed_then_discarded()
        {
            RepositoryManager.CreateNewConfig(work, "client-42", "main");
            File.WriteAllText(Path.Combine(work, "settings.xml"), "<b/>");
            File.WriteAllText(Path.Combine(work, "logo.png"), "x");

            var changes = RepositoryManager.GetPendingChanges(work).OrderBy(c => c.Path).ToList();
            Assert.Equal(new[] { ("logo.png", ChangeType.Added), ("settings.xml", ChangeType.Modified) }, changes.Select(c => (c.Path, c.ChangeType)));

            RepositoryManager.SaveAllChanges(work, "client 42");
            RepositoryManager.PublishConfig(work, "client-42");
            Assert.Empty(RepositoryManager.GetPendingChanges(work));
            Assert.Equal("client-42", RepositoryManager.GetCurrentConfigName(work));
            Assert.Contains("client-42", RepositoryManager.GetRemoteConfigs(work));

            File.WriteAllText(Path.Combine(work, "settings.xml"), "<c/>");
            File.WriteAllText(Path.Combine(work, "new.txt"), "y");
            RepositoryManager.Discard(work);
            Assert.Empty(RepositoryManager.GetPendingChanges(work));
            Assert.Equal("<b/>", File.ReadAllText(Path.Combine(work, "settings.xml")));
        }

        [Fact]
        public void A_failed_publish_is_taken_back_keeping_the_changes_and_a_folder_outside_git_is_told_apart()
        {
            File.WriteAllText(Path.Combine(work, "settings.xml"), "<d/>");
            RepositoryManager.SaveAllChanges(work, "local");
            Assert.Throws<RepositoryManagerException>(() => RepositoryManager.PublishConfig(work, "no-such-branch"));
            RepositoryManager.RestorePreviousVersion(work);
            Assert.Equal(ChangeType.Modified, RepositoryManager.GetPendingChanges(work).Single().ChangeType);

            Assert.Throws<NotInRepositoryException>(() => RepositoryManager.GetCurrentConfigName(Path.GetTempPath()));
        }

        private static void Run(string folder, string arguments)
        {
            var info = new ProcessStartInfo("git", arguments) { WorkingDirectory = folder, UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
            {
                process.StandardOutput.ReadToEnd();
                var error = process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0) throw new InvalidOperationException("git " + arguments + ": " + error);
            }
        }
    }
}
