// Stand-in for Microsoft.Practices.EnterpriseLibrary.Data's DatabaseFactory and Database (Enterprise
// Library Data Access block, not served by any registry): the called members only. CreateDatabase
// reads the program's config file: dataConfiguration's defaultDatabase names the connection string,
// whose providerName picks the DbProviderFactory that does the work.
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Xml;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    public static class DatabaseFactory
    {
        /// <summary>The database that dataConfiguration's defaultDatabase names.</summary>
        public static Database CreateDatabase()
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile);
            XmlAttribute name = (XmlAttribute)doc.SelectSingleNode("/configuration/dataConfiguration/@defaultDatabase");
            if (name == null || name.Value.Length == 0)
                throw new ConfigurationErrorsException("The configuration file names no default database (dataConfiguration defaultDatabase).");
            return CreateDatabase(name.Value);
        }

        /// <summary>The database of the named connection string.</summary>
        public static Database CreateDatabase(string name)
        {
            ConnectionStringSettings settings = ConfigurationManager.ConnectionStrings[name];
            if (settings == null)
                throw new ConfigurationErrorsException("The configuration file has no connection string named " + name + ".");
            if (string.IsNullOrEmpty(settings.ProviderName))
                throw new ConfigurationErrorsException("The connection string " + name + " names no providerName.");
            return new Database(settings.ConnectionString, DbProviderFactories.GetFactory(settings.ProviderName));
        }
    }

    public class Database
    {
        private readonly string connectionString;

        public Database(string connectionString, DbProviderFactory dbProviderFactory)
        {
            this.connectionString = connectionString;
            DbProviderFactory = dbProviderFactory;
        }

        public DbProviderFactory DbProviderFactory { get; private set; }

        public string ConnectionString
        {
            get { return connectionString; }
        }

        /// <summary>A new, closed connection to the database.</summary>
        public DbConnection CreateConnection()
        {
            DbConnection connection = DbProviderFactory.CreateConnection();
            connection.ConnectionString = connectionString;
            return connection;
        }

        public DbCommand GetSqlStringCommand(string query)
        {
            DbCommand command = DbProviderFactory.CreateCommand();
            command.CommandType = CommandType.Text;
            command.CommandText = query;
            return command;
        }

        /// <summary>Runs the command on its own connection and returns the result sets.</summary>
        public DataSet ExecuteDataSet(DbCommand command)
        {
            DataSet ds = new DataSet();
            using (DbConnection connection = CreateConnection())
            {
                connection.Open();
                command.Connection = connection;
                DbDataAdapter adapter = DbProviderFactory.CreateDataAdapter();
                adapter.SelectCommand = command;
                adapter.Fill(ds);
                command.Connection = null;
            }
            return ds;
        }

        /// <summary>Runs the command inside the transaction, on its connection.</summary>
        public object ExecuteScalar(DbCommand command, DbTransaction transaction)
        {
            Enlist(command, transaction);
            return command.ExecuteScalar();
        }

        /// <summary>Runs the command inside the transaction, on its connection.</summary>
        public int ExecuteNonQuery(DbCommand command, DbTransaction transaction)
        {
            Enlist(command, transaction);
            return command.ExecuteNonQuery();
        }

        private static void Enlist(DbCommand command, DbTransaction transaction)
        {
            command.Connection = transaction.Connection;
            command.Transaction = transaction;
        }
    }
}
