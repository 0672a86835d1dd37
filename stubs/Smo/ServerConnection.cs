// Stand-in for Microsoft.SqlServer.Management.Common.ServerConnection (SMO): a server name and a
// login, turned into a System.Data.SqlClient connection string.
using System.Data.SqlClient;

namespace Microsoft.SqlServer.Management.Common
{
    public class ServerConnection
    {
        public ServerConnection() : this("(local)") { }

        public ServerConnection(string serverInstance)
        {
            ServerInstance = serverInstance;
            LoginSecure = true;
        }

        public string ServerInstance { get; set; }
        public bool LoginSecure { get; set; }
        public string Login { get; set; }
        public string Password { get; set; }

        /// <summary>
        /// Read-only here and rebuilt from these properties on each read, whereas SMO's
        /// ServerConnection also lets its connection string be set.
        /// </summary>
        public string ConnectionString
        {
            get
            {
                var b = new SqlConnectionStringBuilder { DataSource = ServerInstance, InitialCatalog = "master" };
                if (LoginSecure)
                    b.IntegratedSecurity = true;
                else
                {
                    b.UserID = Login ?? "";
                    b.Password = Password ?? "";
                }
                return b.ConnectionString;
            }
        }
    }
}
