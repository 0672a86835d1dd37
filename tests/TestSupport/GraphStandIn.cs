using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;

namespace TestSupport
{
    /// <summary>
    /// Starts stubs/Graph (sign-in and Microsoft Graph stand-in) on a free loopback port with the
    /// given JSON of apps, users and devices, and makes Mono trust its certificate for this test
    /// process and the programs it starts (a user certificate store under XDG_CONFIG_HOME).
    /// AuthorityHost and GraphBaseUrl are the values that point a program at it.
    /// </summary>
    public sealed class GraphStandIn : IDisposable
    {
        public static readonly string TrustFolder = Path.Combine(Path.GetTempPath(), "flextrust-" + Guid.NewGuid().ToString("N"));
        public readonly int Port;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "graphstandin-" + Guid.NewGuid().ToString("N"));
        private readonly Process process;

        public GraphStandIn(string json)
        {
            Port = SqlServerStandIn.FreePort();
            Directory.CreateDirectory(Folder);
            File.WriteAllText(Path.Combine(Folder, "graph.json"), json);
            string cert = Path.Combine(Folder, "cert.pem");
            string dll = Path.Combine(SqlServerStandIn.Root, "stubs", "Graph", "bin", "Graph.dll");
            process = Process.Start(new ProcessStartInfo("dotnet", "\"" + dll + "\" --port " + Port + " --data \"" + Path.Combine(Folder, "graph.json") + "\" --cert \"" + cert + "\"") { UseShellExecute = false });
            var until = DateTime.Now.AddSeconds(60);
            while (true)
            {
                try { using (var c = new TcpClient("localhost", Port)) break; }
                catch (SocketException)
                {
                    if (process.HasExited || DateTime.Now > until) throw new InvalidOperationException("Graph stand-in did not start");
                    Thread.Sleep(200);
                }
            }
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", TrustFolder);
            using (var sync = Process.Start(new ProcessStartInfo("cert-sync", "--quiet --user \"" + cert + "\"") { UseShellExecute = false }))
                sync.WaitForExit();
        }

        public string AuthorityHost => "https://localhost:" + Port + "/";
        public string GraphBaseUrl => "https://localhost:" + Port + "/v1.0";

        public void Dispose()
        {
            try { if (!process.HasExited) process.Kill(); process.WaitForExit(5000); } catch (Exception) { }
            try { Directory.Delete(Folder, true); } catch (Exception) { }
        }
    }
}
