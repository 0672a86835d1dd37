/*
 * Starts a SQL Server–compatible server from the repository's stubs folder through dotnet on a
 * free loopback port, optionally runs db/FlexReport.sql into FlexReport, then polls the port until
 * it accepts connections. Root is located once, by walking up to FlexReport.sln, and ProgramFolder
 * and Slapd also read it. Dispose kills the process and deletes its temporary data folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace TestSupport
{
    /// <summary>
    /// Starts stubs/SqlServer on a free loopback port with a temp data folder, loads db/FlexReport.sql
    /// into the database FlexReport, and stops it on Dispose.
    /// </summary>
    public sealed class SqlServerStandIn : IDisposable
    {
        /// <summary>
        /// Null when no ancestor folder holds FlexReport.sln; the Path.Combine calls that use it
        /// then throw.
        /// </summary>
        public static readonly string Root = FindRoot();
        public readonly int Port;
        public readonly string DataFolder;
        public const string Database = "FlexReport";
        private readonly Process process;

        public SqlServerStandIn(bool loadSchema = true)
        {
            Port = FreePort();
            DataFolder = Path.Combine(Path.GetTempPath(), "sqlstandin-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(DataFolder);
            string dll = Path.Combine(Root, "stubs", "SqlServer", "bin", "SqlServer.dll");
            string args = "\"" + dll + "\" --port " + Port + " --data \"" + DataFolder + "\"";
            if (loadSchema)
                args += " --script \"" + Path.Combine(Root, "db", "FlexReport.sql") + "\" --database " + Database;
            var info = new ProcessStartInfo("dotnet", args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            process = Process.Start(info);
            // Standard output is read and thrown away so the redirected pipe keeps draining; error
            // lines are echoed to this process's stderr with a prefix.
            process.OutputDataReceived += (s, e) => { };
            process.ErrorDataReceived += (s, e) => { if (e.Data != null) Console.Error.WriteLine("[SqlServer] " + e.Data); };
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            var until = DateTime.Now.AddSeconds(60);
            // Retries every 200 ms for up to 60 s, and gives up at once if the server process has
            // already exited.
            while (true)
            {
                try { using (var c = new TcpClient("127.0.0.1", Port)) break; }
                catch (SocketException)
                {
                    if (process.HasExited || DateTime.Now > until) throw new InvalidOperationException("SQL Server stand-in did not start");
                    Thread.Sleep(200);
                }
            }
        }

        /// <summary>"127.0.0.1,port", as a SQL Server name in a connection string.</summary>
        public string Server => "127.0.0.1," + Port;

        public string ConnectionString(string database = Database) =>
            "Data Source=" + Server + ";Initial Catalog=" + database + ";User ID=sa;Password=sa;";

        public void Dispose()
        {
            // Errors are swallowed so Dispose never throws and the folder delete still runs.
            try { if (!process.HasExited) process.Kill(); process.WaitForExit(5000); } catch (Exception) { }
            try { Directory.Delete(DataFolder, true); } catch (Exception) { }
        }

        /// <summary>
        /// Binding port 0 makes the OS pick an unused loopback port, which is read back and
        /// released for the server to bind.
        /// </summary>
        public static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        /// <summary>
        /// TrimEnd makes GetDirectoryName return the parent, e.g. "/repo/tests/bin/" becomes
        /// "/repo/tests/bin" and then "/repo/tests"; at the filesystem root it returns null and the
        /// loop ends.
        /// </summary>
        private static string FindRoot()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (dir != null && !File.Exists(Path.Combine(dir, "FlexReport.sln")))
                dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar));
            return dir;
        }
    }
}
