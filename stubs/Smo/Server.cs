// Stand-in for Microsoft.SqlServer.Management.Smo.Server / Database (SMO): the server's databases,
// read from sys.databases over System.Data.SqlClient when Databases is first read.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using Microsoft.SqlServer.Management.Common;

namespace Microsoft.SqlServer.Management.Smo
{
    public class Server
    {
        private List<Database> databases;

        public Server() : this(new ServerConnection()) { }

        public Server(ServerConnection serverConnection)
        {
            ConnectionContext = serverConnection;
        }

        public ServerConnection ConnectionContext { get; private set; }

        /// <summary>
        /// Databases is a plain IEnumerable of Database here, where SMO gives a DatabaseCollection
        /// that can also be indexed by name.
        /// </summary>
        public IEnumerable Databases
        {
            get
            {
                if (databases == null)
                {
                    var list = new List<Database>();
                    using (var con = new SqlConnection(ConnectionContext.ConnectionString))
                    {
                        con.Open();
                        using (var cmd = new SqlCommand("SELECT name FROM sys.databases", con))
                        using (var r = cmd.ExecuteReader())
                            while (r.Read())
                                list.Add(new Database(this, r.GetString(0)));
                    }
                    databases = list;
                }
                return databases;
            }
        }
    }

    public class Database
    {
        private static readonly string[] SystemNames = { "master", "model", "msdb", "tempdb" };

        public Database(Server server, string name)
        {
            Parent = server;
            Name = name;
        }

        public Server Parent { get; private set; }
        public string Name { get; private set; }
        public bool IsSystemObject => Array.IndexOf(SystemNames, Name.ToLowerInvariant()) >= 0;
    }
}
