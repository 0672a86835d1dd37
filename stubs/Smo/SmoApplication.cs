// Stand-in for Microsoft.SqlServer.Management.Smo.SmoApplication (SMO): lists SQL Server
// instances through the SQL Server Resolution Protocol (a CLNT_BCAST_EX request to UDP 1434 on
// this machine and, unless localOnly, the broadcast address; SVR_RESP answers).
using System;
using System.Collections.Generic;
using System.Data;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace Microsoft.SqlServer.Management.Smo
{
    public static class SmoApplication
    {
        private const int BrowserPort = 1434;

        public static DataTable EnumAvailableSqlServers(bool localOnly)
        {
            var table = new DataTable("SqlServers");
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("Server", typeof(string));
            table.Columns.Add("Instance", typeof(string));
            table.Columns.Add("IsClustered", typeof(bool));
            table.Columns.Add("Version", typeof(string));
            table.Columns.Add("IsLocal", typeof(bool));

            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            using (var udp = new UdpClient(new IPEndPoint(IPAddress.Any, 0)))
            {
                udp.EnableBroadcast = true;
                var request = new byte[] { 0x02 };
                udp.Send(request, 1, new IPEndPoint(IPAddress.Loopback, BrowserPort));
                if (!localOnly)
                {
                    try { udp.Send(request, 1, new IPEndPoint(IPAddress.Broadcast, BrowserPort)); }
                    catch (SocketException) { }
                }
                DateTime until = DateTime.Now.AddSeconds(2);
                while (true)
                {
                    int left = (int)(until - DateTime.Now).TotalMilliseconds;
                    if (left <= 0) break;
                    udp.Client.ReceiveTimeout = left;
                    byte[] answer;
                    IPEndPoint from = null;
                    try { answer = udp.Receive(ref from); }
                    catch (SocketException) { break; }
                    if (answer.Length < 3 || answer[0] != 0x05) continue;
                    int size = Math.Min(answer[1] | (answer[2] << 8), answer.Length - 3);
                    string text = Encoding.ASCII.GetString(answer, 3, size);
                    foreach (string record in text.Split(new[] { ";;" }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        string[] parts = record.Split(';');
                        for (int i = 0; i + 1 < parts.Length; i += 2)
                            values[parts[i]] = parts[i + 1];
                        string server, instance, clustered, version;
                        if (!values.TryGetValue("ServerName", out server)) continue;
                        values.TryGetValue("InstanceName", out instance);
                        values.TryGetValue("IsClustered", out clustered);
                        values.TryGetValue("Version", out version);
                        string name = string.IsNullOrEmpty(instance) || instance.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase)
                            ? server : server + "\\" + instance;
                        if (seen.Add(name))
                            table.Rows.Add(name, server, instance ?? "", "Yes".Equals(clustered, StringComparison.OrdinalIgnoreCase), version ?? "", IPAddress.IsLoopback(from.Address));
                    }
                }
            }
            return table;
        }
    }
}
