// Stand-in for SQL Server (for runs and tests on machines without one): listens for TDS on loopback
// and keeps each database as a SQLite file DIR/NAME.db. Answers SQL Server Browser requests on UDP
// 1434 with this instance's name and port. Accepts the SQL logins given with --login (sa with password
// sa when none is given); any other user or password fails as on SQL Server (error 18456).
//   dotnet SqlServer.dll --port N --data DIR [--script FILE --database NAME] [--login USER:PASSWORD ...]
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

static class Server
{
    public static readonly string Name = Environment.MachineName;
    /// <summary>The SQL logins accepted: user name (any case) and password.</summary>
    public static readonly Dictionary<string, string> Logins = new(StringComparer.OrdinalIgnoreCase);

    static int Main(string[] args)
    {
        int port = 1433;
        string data = "data", script = null, database = null;
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[i + 1]); break;
                case "--data": data = args[i + 1]; break;
                case "--script": script = args[i + 1]; break;
                case "--database": database = args[i + 1]; break;
                case "--login" when args[i + 1].Contains(':'):
                    int colon = args[i + 1].IndexOf(':');
                    Logins[args[i + 1][..colon]] = args[i + 1][(colon + 1)..];
                    break;
                default: Console.Error.WriteLine("usage: SqlServer --port N --data DIR [--script FILE --database NAME] [--login USER:PASSWORD ...]"); return 2;
            }
        }
        if (Logins.Count == 0) Logins["sa"] = "sa";
        data = Path.GetFullPath(data);
        Directory.CreateDirectory(data);
        if (script != null) RunScript(data, script, database ?? "master");

        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        StartBrowser(port);
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{port}, data in {data}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => new TdsConnection(client, data).Run()) { IsBackground = true }.Start();
        }
    }

    /// <summary>Creates the database if needed and runs the script's GO-separated batches in it.</summary>
    static bool RunScript(string data, string file, string database)
    {
        if (!File.Exists(file)) { Console.Error.WriteLine($"script not found: {file}"); return false; }
        using var s = new SqlSession(data);
        if (s.FileOf(database) == null) s.CreateDatabaseFile(database);
        s.OpenDatabase(database);
        bool ok = true;
        int n = 0;
        foreach (var batch in Lexer.SplitGo(File.ReadAllText(file)))
        {
            n++;
            var w = new TdsWriter();
            s.Batch(batch, w);
            foreach (var msg in w.Errors) { Console.Error.WriteLine($"{file}, batch {n}: {msg}"); ok = false; }
        }
        return ok;
    }

    /// <summary>SQL Server Resolution Protocol: answers CLNT_BCAST_EX / CLNT_UCAST_EX / CLNT_UCAST_INST on
    /// UDP 1434 (loopback). While another instance holds the port, tries again now and then.</summary>
    static void StartBrowser(int port)
    {
        new Thread(() =>
        {
            UdpClient udp = null;
            bool told = false;
            while (udp == null)
            {
                try { udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 1434)); }
                catch (SocketException)
                {
                    if (!told) Console.Error.WriteLine("UDP 1434 is taken: no browser answers from this instance while it is");
                    told = true;
                    Thread.Sleep(5000);
                }
            }
            string text = $"ServerName;{Name};InstanceName;MSSQLSERVER;IsClustered;No;Version;16.0.1000.6;tcp;{port};;";
            var body = Encoding.ASCII.GetBytes(text);
            var resp = new byte[3 + body.Length];
            resp[0] = 0x05;
            BitConverter.GetBytes((ushort)body.Length).CopyTo(resp, 1);
            body.CopyTo(resp, 3);
            while (true)
            {
                try
                {
                    var from = new IPEndPoint(IPAddress.Any, 0);
                    var req = udp.Receive(ref from);
                    if (req.Length > 0 && req[0] is 2 or 3 or 4) udp.Send(resp, resp.Length, from);
                }
                catch (Exception e) { Console.Error.WriteLine(e.Message); }
            }
        }) { IsBackground = true }.Start();
    }
}
