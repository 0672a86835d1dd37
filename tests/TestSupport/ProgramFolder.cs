using System;
using System.Diagnostics;
using System.IO;

namespace TestSupport
{
    /// <summary>
    /// A temp folder holding copies of programs from bin/ and the FENROTORFlexReport.exe.config they
    /// read beside them; runs them under Mono with the test registry and returns the exit code.
    /// </summary>
    public sealed class ProgramFolder : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "flexprog-" + Guid.NewGuid().ToString("N"));

        public ProgramFolder(params string[] files)
        {
            Directory.CreateDirectory(Folder);
            foreach (string f in files)
                File.Copy(Path.Combine(SqlServerStandIn.Root, "bin", f), Path.Combine(Folder, f), true);
        }

        /// <summary>Writes FENROTORFlexReport.exe.config selecting a SQL Server connection string.</summary>
        public void WriteFlexReportConfig(string connectionString, string name = "Connectionstring")
        {
            File.WriteAllText(Path.Combine(Folder, "FENROTORFlexReport.exe.config"),
                "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<configuration>\n" +
                "  <configSections>\n    <section name=\"dataConfiguration\" type=\"Microsoft.Practices.EnterpriseLibrary.Data.Configuration.DatabaseSettings, Microsoft.Practices.EnterpriseLibrary.Data\" />\n  </configSections>\n" +
                "  <dataConfiguration defaultDatabase=\"" + name + "\" />\n" +
                "  <connectionStrings>\n    <add name=\"" + name + "\" connectionString=\"" + connectionString + "\" providerName=\"System.Data.SqlClient\" />\n  </connectionStrings>\n</configuration>\n");
        }

        /// <summary>Runs "mono exe args" in this folder and waits for it to end.</summary>
        public int Run(string exe, params string[] args)
        {
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(Folder, exe) + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")))
            {
                UseShellExecute = false,
                WorkingDirectory = Folder,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            };
            info.EnvironmentVariables["MONO_REGISTRY_PATH"] = TestRegistry.Folder;
            using (var p = Process.Start(info))
            {
                var stdout = p.StandardOutput.ReadToEndAsync();
                string output = p.StandardError.ReadToEnd() + stdout.Result;
                if (!p.WaitForExit(120000)) { p.Kill(); throw new TimeoutException(exe + " did not end: " + output); }
                return p.ExitCode;
            }
        }

        public void Dispose()
        {
            try { Directory.Delete(Folder, true); } catch (Exception) { }
        }
    }

    /// <summary>
    /// Points Mono's file-based registry (HKLM) at a temp folder for this test process and the
    /// programs it starts. Call Use() before the first registry access.
    /// </summary>
    public static class TestRegistry
    {
        public static readonly string Folder = Path.Combine(Path.GetTempPath(), "flexreg-" + Guid.NewGuid().ToString("N"));

        static TestRegistry()
        {
            Directory.CreateDirectory(Folder);
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Folder);
        }

        public static void Use() { }
    }
}
