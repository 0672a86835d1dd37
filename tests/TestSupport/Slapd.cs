using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;

namespace TestSupport
{
    /// <summary>
    /// On-prem Active Directory for a test: Debian's slapd with stubs/Ldap's configuration (AD's user
    /// and computer schema, dc=example,dc=local) on a free loopback port, loaded from an LDIF.
    /// </summary>
    public sealed class Slapd : IDisposable
    {
        public const string AdminDn = "cn=admin,dc=example,dc=local", AdminPassword = "secret";
        public readonly int Port;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "slapd-" + Guid.NewGuid().ToString("N"));
        private readonly Process process;

        public Slapd(string ldif)
        {
            Port = SqlServerStandIn.FreePort();
            Directory.CreateDirectory(Path.Combine(Folder, "db"));
            foreach (string f in Directory.GetFiles(Path.Combine(SqlServerStandIn.Root, "stubs", "Ldap")))
                File.Copy(f, Path.Combine(Folder, Path.GetFileName(f)));
            File.WriteAllText(Path.Combine(Folder, "data.ldif"), ldif);
            using (var add = Start("slapadd", "-f slapd.conf -l data.ldif"))
            {
                string output = add.StandardError.ReadToEnd();
                add.WaitForExit();
                if (add.ExitCode != 0) throw new InvalidOperationException("slapadd failed: " + output);
            }
            // slapd goes to the background once it serves; its process id is then in slapd.pid.
            using (var slapd = Start("slapd", "-f slapd.conf -h ldap://localhost:" + Port + "/"))
                slapd.WaitForExit();
            var until = DateTime.Now.AddSeconds(30);
            while (true)
            {
                try { using (var c = new TcpClient("localhost", Port)) break; }
                catch (SocketException)
                {
                    if (DateTime.Now > until) throw new InvalidOperationException("slapd did not start");
                    Thread.Sleep(200);
                }
            }
            process = Process.GetProcessById(int.Parse(File.ReadAllText(Path.Combine(Folder, "slapd.pid")).Trim()));
        }

        /// <summary>"LDAP://localhost:port/base", an LDAP path as a program takes it.</summary>
        public string LdapPath(string baseDn = "dc=example,dc=local") => "LDAP://localhost:" + Port + "/" + baseDn;

        private Process Start(string file, string args) =>
            Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, WorkingDirectory = Folder, RedirectStandardError = file == "slapadd" });

        public void Dispose()
        {
            try { if (!process.HasExited) process.Kill(); process.WaitForExit(5000); } catch (Exception) { }
            try { Directory.Delete(Folder, true); } catch (Exception) { }
        }
    }
}
