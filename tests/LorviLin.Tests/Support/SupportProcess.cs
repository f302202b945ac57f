using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace LorviLin.Tests.SupportTool
{
    // Runs Support.exe under mono as a child process with a registry of its own: HOME holds
    // HKEY_CURRENT_USER, MONO_REGISTRY_PATH holds HKEY_LOCAL_MACHINE and HKEY_USERS.
    internal sealed class SupportProcess : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "support-" + Guid.NewGuid().ToString("N"));

        // Returns what the run wrote to its output.
        public string Run(params string[] args)
        {
            // CodeBase: the test run may load a shadow copy that stands alone.
            var exe = new Uri(typeof(global::Support.Checks.CheckBase).Assembly.CodeBase).LocalPath;
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args))
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                WorkingDirectory = Root,
            };
            Directory.CreateDirectory(Path.Combine(Root, "home"));
            info.EnvironmentVariables["HOME"] = Path.Combine(Root, "home");
            info.EnvironmentVariables["MONO_REGISTRY_PATH"] = Path.Combine(Root, "machine");
            using (var process = Process.Start(info))
            {
                process.StandardInput.Close();
                var output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return output;
            }
        }

        // A key under HKEY_LOCAL_MACHINE or HKEY_USERS, as mono lays it out: one folder a key.
        string KeyFolder(string hive, string path)
        {
            return Path.Combine(new[] { Root, "machine", hive }.Concat(path.ToLowerInvariant().Split('\\')).ToArray());
        }

        public void SetLoadBehavior(string hive, string path, int value)
        {
            Directory.CreateDirectory(KeyFolder(hive, path));
            File.WriteAllText(Path.Combine(KeyFolder(hive, path), "values.xml"),
                "<values>\n<value name=\"LoadBehavior\"\ntype=\"int\">" + value + "</value>\n</values>");
        }

        // The add-in's manifest, for the user: it says where LorviLin is installed.
        public void SetManifest(string binariesFolder)
        {
            var key = Path.Combine(Root, "home", ".mono", "registry", "CurrentUser", "software", "microsoft", "office", "excel", "addins", "jalbera.lorvilin.excel");
            Directory.CreateDirectory(key);
            File.WriteAllText(Path.Combine(key, "values.xml"),
                "<values>\n<value name=\"Manifest\"\ntype=\"string\">" + binariesFolder + "/Jalbera.LorviLin.Excel.vsto|vstolocal</value>\n</values>");
        }

        public int GetLoadBehavior(string hive, string path)
        {
            var values = File.ReadAllText(Path.Combine(KeyFolder(hive, path), "values.xml"));
            return int.Parse(Regex.Match(values, "name=\"LoadBehavior\"\\s+type=\"int\">(\\d+)<").Groups[1].Value);
        }

        public void Dispose()
        {
            Directory.Delete(Root, true);
        }
    }
}
