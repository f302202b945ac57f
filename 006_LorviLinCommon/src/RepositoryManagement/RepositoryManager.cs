using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace LorviLin.Common.RepositoryManagement
{
    /// <summary>
    /// The integrators' configuration repository, through the Git command line: each branch ("config")
    /// holds one client's or account's customization. Remote operations use the remote "origin" and
    /// whatever credentials Git itself is set up with.
    /// </summary>
    public static class RepositoryManager
    {
        private const string Remote = "origin";

        public static string GetCurrentConfigName(string repositoryPath) =>
            Git(repositoryPath, "rev-parse", "--abbrev-ref", "HEAD").Trim();

        public static List<string> GetRemoteConfigNames(string repositoryPath) =>
            Lines(Git(repositoryPath, "branch", "-r", "--format=%(refname:short)"))
                .Where(name => name.StartsWith(Remote + "/") && name != Remote + "/HEAD")
                .Select(name => name.Substring(Remote.Length + 1))
                .ToList();

        /// <summary>The libraries of the current config: the folders at the root of its working tree.</summary>
        public static List<string> GetCurrentLibraryNames(string repositoryPath) =>
            Directory.GetDirectories(Root(repositoryPath))
                .Select(Path.GetFileName)
                .Where(name => name != ".git")
                .OrderBy(name => name, StringComparer.OrdinalIgnoreCase)
                .ToList();

        public static List<FileChanged> GetPendingChanges(string repositoryPath) =>
            Lines(Git(repositoryPath, "status", "--porcelain", "--untracked-files=all"))
                .Select(ParseStatusLine)
                .ToList();

        /// <summary>Fetches the remote configs and returns their names.</summary>
        public static List<string> GetRemoteConfigs(string repositoryPath)
        {
            Git(repositoryPath, "fetch", "--prune", Remote);
            return GetRemoteConfigNames(repositoryPath);
        }

        public static void LoadConfig(string repositoryPath, string configName)
        {
            var localBranches = Lines(Git(repositoryPath, "branch", "--format=%(refname:short)"));
            if (localBranches.Contains(configName))
                Git(repositoryPath, "checkout", configName);
            else
                Git(repositoryPath, "checkout", "-b", configName, "--track", Remote + "/" + configName);
        }

        public static void CreateNewConfig(string repositoryPath, string newConfigName, string sourceConfigName) =>
            Git(repositoryPath, "checkout", "-b", newConfigName, Remote + "/" + sourceConfigName, "--no-track");

        public static void PublishConfig(string repositoryPath, string configName) =>
            Git(repositoryPath, "push", "--set-upstream", Remote, configName);

        public static void SynchronizeConfig(string repositoryPath, string configName) =>
            Git(repositoryPath, "pull", "--ff-only", Remote, configName);

        /// <summary>Adds every change of the working tree (new and deleted files too) and commits it.</summary>
        public static void SaveAllChanges(string repositoryPath, string message)
        {
            Git(repositoryPath, "add", "--all");
            Git(repositoryPath, "commit", "-m", message);
        }

        /// <summary>Takes back the last commit; its changes stay in the working tree.</summary>
        public static void RestorePreviousVersion(string repositoryPath) =>
            Git(repositoryPath, "reset", "--soft", "HEAD~1");

        /// <summary>Drops every pending change: modified files go back to the last commit, new files are deleted.</summary>
        public static void Discard(string repositoryPath)
        {
            Git(repositoryPath, "reset", "--hard", "HEAD");
            Git(repositoryPath, "clean", "-fd");
        }

        private static string Root(string repositoryPath) =>
            Git(repositoryPath, "rev-parse", "--show-toplevel").Trim();

        private static FileChanged ParseStatusLine(string line)
        {
            var status = line.Substring(0, 2);
            var path = line.Substring(3);
            var arrow = path.IndexOf(" -> ", StringComparison.Ordinal);
            if (arrow >= 0) path = path.Substring(arrow + 4);
            path = path.Trim('"');
            ChangeType changeType;
            if (status.Contains("R")) changeType = ChangeType.Renamed;
            else if (status.Contains("D")) changeType = ChangeType.Deleted;
            else if (status.Contains("?") || status.Contains("A")) changeType = ChangeType.Added;
            else if (status.Contains("M")) changeType = ChangeType.Modified;
            else changeType = ChangeType.Unmodified;
            return new FileChanged(path, changeType);
        }

        private static List<string> Lines(string output) =>
            output.Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.TrimEnd()).Where(l => l.Length > 0).ToList();

        private static string Git(string repositoryPath, params string[] arguments)
        {
            if (!Directory.Exists(repositoryPath))
                throw new NotInRepositoryException($"The folder {repositoryPath} does not exist.");
            var startInfo = new ProcessStartInfo(FindGit(), string.Join(" ", arguments.Select(Quote)))
            {
                WorkingDirectory = repositoryPath,
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
                StandardOutputEncoding = Encoding.UTF8,
                StandardErrorEncoding = Encoding.UTF8
            };
            startInfo.EnvironmentVariables["GIT_TERMINAL_PROMPT"] = "0";
            using (var process = Process.Start(startInfo))
            {
                var error = process.StandardError.ReadToEndAsync();
                var output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode == 0) return output;
                if (error.Result.Contains("not a git repository"))
                    throw new NotInRepositoryException($"{repositoryPath} is not in a Git repository.");
                throw new RepositoryManagerException($"git {arguments.FirstOrDefault()} failed: {error.Result.Trim()}");
            }
        }

        private static string FindGit()
        {
            var names = Environment.OSVersion.Platform == PlatformID.Win32NT ? new[] { "git.exe" } : new[] { "git" };
            var folders = (Environment.GetEnvironmentVariable("PATH") ?? "").Split(Path.PathSeparator);
            var found = folders.Where(folder => folder.Length > 0)
                .SelectMany(folder => names.Select(name => Path.Combine(folder, name)))
                .FirstOrDefault(File.Exists);
            return found ?? throw new RepositoryManagerNotFoundException("Git is not installed: no git executable on the PATH.");
        }

        private static string Quote(string argument) =>
            argument.Length > 0 && argument.All(c => !char.IsWhiteSpace(c) && c != '"') ? argument : "\"" + argument.Replace("\"", "\\\"") + "\"";
    }
}
