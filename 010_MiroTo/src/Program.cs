/*
 * Reads and writes groupings of users, hosts, custom properties, groups and memberships. The data
 * lives in either a SQL Server or an Access database, and the provider is chosen at run time by
 * whether the SQL connection string is empty. Most public methods open a fresh connection for each
 * call. The map methods instead open one connection and pass it to private lookup helpers, each of
 * which runs one scalar query on it. Mapping makes sure a group row exists for each
 * 'property~group' key, reads back its id, and then inserts any missing membership rows for the
 * listed ids. Most failures are caught and turned into empty results, 0 or nothing, and Main runs
 * an initialization call followed by two mapping calls, blocking on each one.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;

using System.DirectoryServices;

using System.Net.NetworkInformation;
using System.Security.Principal;


using System.Configuration.Install;

using System.Linq;
using System.Data;
using System.Threading.Tasks;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Configuration;
using System.Data.Common;

namespace MiroTo
{
    /// <summary>
    /// Row shape for tblUserDetails as read by GetUserList.
    /// </summary>
    public class Users
    {
        public int UserId { get; set; }
        public string UserName { get; set; }
    }
    /// <summary>
    /// Row shape for tblHostDetails as read by GetDeviceList, filled from HostID and HostName.
    /// </summary>
    public class Devices
    {
        public int DevicesId { get; set; }
        public string DevicesName { get; set; }
    }

    public class LocalDbSync
    {
        /// <summary>
        /// An empty value here is the switch that sends most calls to the Access database instead.
        /// Both configuration entries must exist, because reading a missing one throws when the
        /// class is first used.
        /// </summary>
        public static string connectionString = ConfigurationManager.ConnectionStrings["Connectionstring"].ConnectionString;
        /// <summary>
        /// Used only when connectionString is empty.
        /// </summary>
        public static string connectionStringAcess = ConfigurationManager.ConnectionStrings["FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString"].ConnectionString;

        public static async Task<List<Users>> GetUserList()
        {
            try
            {
                // GetDataAsync catches its own errors. A failed connection, or a NULL UserName
                // (GetString throws on DBNull), therefore yields the rows mapped before the
                // failure rather than reaching the catch below.
                return await GetDataAsync(
                     "SELECT userID, UserName FROM tblUserDetails",
                  connectionString != "" ? "Sql" : "Access",
                   reader => new Users
                   {
                       UserId = reader.GetInt32(reader.GetOrdinal("userID")),
                       UserName = reader.GetString(reader.GetOrdinal("UserName"))
                   });
            }
            catch (Exception ex)
            {
                return new List<Users>();
            }
        }

        public static async Task<List<Devices>> GetDeviceList()
        {
            try
            {
                // As with users, a read error inside GetDataAsync gives back a partial or empty
                // list rather than an exception.
                return await GetDataAsync(
                     " SELECT HostID, HostName FROM tblHostDetails",
                  connectionString != "" ? "Sql" : "Access",
                   reader => new Devices
                   {
                       DevicesId = reader.GetInt32(reader.GetOrdinal("HostID")),
                       DevicesName = reader.GetString(reader.GetOrdinal("HostName"))
                   });
            }
            catch (Exception ex)
            {
                return new List<Devices>();
            }
        }
        public static async Task<List<string>> GetCustomProperties(string type)
        {
            try
            {
                // The type is placed in the query text with each single quote doubled, so O'Hara
                // becomes O''Hara inside the literal. A null type becomes '', which matches only
                // properties whose type is an empty string.
                return await GetDataAsync(
                     " SELECT PropertiesName  FROM tblPropertiesList where PropertiesType ='" + (type ?? "").Replace("'", "''") + "'",
                  connectionString != "" ? "Sql" : "Access",
                   reader => reader.GetString(reader.GetOrdinal("PropertiesName")));
            }
            catch (Exception ex)
            {
                return new List<string>();
            }
        }
        public static async Task MapUserGroups(Dictionary<string, List<int>> GroupsAssociateUsers)
        {
            // The same empty-string test picks the connection class and every command class below,
            // so the casts of conn to SqlConnection or OleDbConnection line up.
            string connectionStringValue = (connectionString != "") ? connectionString : connectionStringAcess;

            try
            {
                // One connection serves the whole batch and is handed to the lookup helpers, which
                // query on it without opening or closing it.
                using (DbConnection conn = connectionString != "" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    await conn.OpenAsync();
                    foreach (KeyValuePair<string, List<int>> groupDetails in GroupsAssociateUsers)
                    {
                        // Keys are "property~group": index 0 names the custom property, index 1
                        // the group. A key with no '~' throws IndexOutOfRange, which the outer
                        // catch passes on, so the caller reports the sync as failed.
                        int GroupId = await GetGroupIdAsync(conn, groupDetails.Key.Split('~')[1], "User");

                        // 0 means no group of that name was found. A failed lookup also returns 0,
                        // which leads to an insert attempt.
                        if (GroupId == 0)
                        {
                            // The new group is tied to the property named before the '~'. If that
                            // property is absent, the lookup returns 0 and the group is stored
                            // with PropertiesID 0.
                            int PropertiesID = await GetPropertiesIdAsync(conn, groupDetails.Key.Split('~')[0]);

                            string query = @"INSERT INTO tblGroups (GroupName,PropertiesID ) 
                                     VALUES(@GroupName ,@PropertiesID)";
                            using (var command = connectionString != "" ? new SqlCommand(query, conn as SqlConnection) : (DbCommand)new OleDbCommand(query, conn as OleDbConnection))
                            {
                                if (command is SqlCommand sqlCommand)
                                {
                                    sqlCommand.Parameters.AddWithValue("@GroupName", groupDetails.Key.Split('~')[1]);
                                    sqlCommand.Parameters.AddWithValue("@PropertiesID", PropertiesID);
                                }
                                else if (command is OleDbCommand oleDbCommand)
                                {
                                    // OleDb binds parameters by position, not by name, so these
                                    // must be added in the order their placeholders appear in the
                                    // INSERT.
                                    oleDbCommand.Parameters.AddWithValue("@GroupName", groupDetails.Key.Split('~')[1]);
                                    oleDbCommand.Parameters.AddWithValue("@PropertiesID", PropertiesID);
                                }
                                // A failure here is not caught locally, so it ends the whole batch
                                // through the rethrow below.
                                await command.ExecuteNonQueryAsync();
                            }
                            // The id is read back by name because the insert does not return it.
                            // The lookup matches on group name only, so a same-named group under
                            // another property would be found and reused.
                            GroupId = await GetGroupIdAsync(conn, groupDetails.Key.Split('~')[1], "User");
                        }

                        foreach (int usersID in groupDetails.Value)
                        {
                            // Ids already linked to this group are skipped, so running the same
                            // map again adds no duplicate membership rows.
                            var result = await GetUserGroupIdAsync(conn, GroupId, usersID, "User");

                            if (result == 0)
                            {
                                string UserGroupEntryQuery = @" INSERT INTO tblUserNameGroup (UserName, GroupId)
                                                                     VALUES (@UserName, @GroupId)";
                                using (var command = connectionString != "" ? new SqlCommand(UserGroupEntryQuery, conn as SqlConnection) : (DbCommand)new OleDbCommand(UserGroupEntryQuery, conn as OleDbConnection))
                                {
                                    if (command is SqlCommand sqlCommand)
                                    {
                                        // The numeric user id, not a name, is stored in the
                                        // UserName column. DeleteUserMap matches on that same
                                        // value.
                                        sqlCommand.Parameters.AddWithValue("@UserName", usersID);
                                        sqlCommand.Parameters.AddWithValue("@GroupId", GroupId);
                                    }
                                    else if (command is OleDbCommand oleDbCommand)
                                    {
                                        oleDbCommand.Parameters.AddWithValue("@UserName", usersID);
                                        oleDbCommand.Parameters.AddWithValue("@GroupId", GroupId);
                                    }
                                    // A failed membership insert is ignored, so the remaining ids
                                    // and groups are still processed.
                                    try
                                    {
                                        await command.ExecuteNonQueryAsync();
                                    }
                                    catch (Exception ex)
                                    {
                                    }
                                }
                            }
                        }
                    }


                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                // Rethrows with the original stack, so the caller sees failures that escape the
                // per-row catch, such as a key with no '~' or a connection that will not open.
                throw;
            }

        }


        /// <summary>
        /// Follows the same flow as MapUserGroups, but writes to tblHostGroups and
        /// tblUserNameHostGroup with host ids. Keys are split on '~' the same way.
        /// </summary>
        public static async Task MapHostGroups(Dictionary<string, List<int>> GroupsAssociateDevice)
        {
            string connectionStringValue = (connectionString != "") ? connectionString : connectionStringAcess;

            try
            {
                using (DbConnection conn = connectionString != "" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    await conn.OpenAsync();


                    foreach (KeyValuePair<string, List<int>> groupDetails in GroupsAssociateDevice)
                    {
                        // The "Host" type makes the lookup search tblHostGroups by HostGroupName.
                        int GroupId = await GetGroupIdAsync(conn, groupDetails.Key.Split('~')[1], "Host");

                        if (GroupId == 0)
                        {
                            int PropertiesID = await GetPropertiesIdAsync(conn, groupDetails.Key.Split('~')[0]);

                            string query = @"INSERT INTO tblHostGroups (HostGroupName,PropertiesID ) 
                                     VALUES(@GroupName ,@PropertiesID)";
                            using (var command = connectionString != "" ? new SqlCommand(query, conn as SqlConnection) : (DbCommand)new OleDbCommand(query, conn as OleDbConnection))
                            {
                                if (command is SqlCommand sqlCommand)
                                {
                                    sqlCommand.Parameters.AddWithValue("@GroupName", groupDetails.Key.Split('~')[1]);
                                    sqlCommand.Parameters.AddWithValue("@PropertiesID", PropertiesID);
                                }
                                else if (command is OleDbCommand oleDbCommand)
                                {
                                    oleDbCommand.Parameters.AddWithValue("@GroupName", groupDetails.Key.Split('~')[1]);
                                    oleDbCommand.Parameters.AddWithValue("@PropertiesID", PropertiesID);
                                }
                                await command.ExecuteNonQueryAsync();
                            }
                            GroupId = await GetGroupIdAsync(conn, groupDetails.Key.Split('~')[1], "Host");
                        }

                        foreach (int hostID in groupDetails.Value)
                        {
                            // A type other than "User" makes the helper check
                            // tblUserNameHostGroup.
                            var result = await GetUserGroupIdAsync(conn, GroupId, hostID, "Host");

                            if (result == 0)
                            {
                                // The parameter names are shared with the user insert; only the
                                // column names differ.
                                string UserGroupEntryQuery = @" INSERT INTO tblUserNameHostGroup (HostName, HostGroupId)
                                                                     VALUES (@UserName, @GroupId)";
                                using (var command = connectionString != "" ? new SqlCommand(UserGroupEntryQuery, conn as SqlConnection) : (DbCommand)new OleDbCommand(UserGroupEntryQuery, conn as OleDbConnection))
                                {
                                    if (command is SqlCommand sqlCommand)
                                    {
                                        // The host id goes into HostName, the column DeleteHostMap
                                        // later matches.
                                        sqlCommand.Parameters.AddWithValue("@UserName", hostID);
                                        sqlCommand.Parameters.AddWithValue("@GroupId", GroupId);
                                    }
                                    else if (command is OleDbCommand oleDbCommand)
                                    {
                                        oleDbCommand.Parameters.AddWithValue("@UserName", hostID);
                                        oleDbCommand.Parameters.AddWithValue("@GroupId", GroupId);
                                    }
                                    // As for users, a failed insert for one host is ignored and
                                    // the loop continues.
                                    try
                                    {
                                        await command.ExecuteNonQueryAsync();
                                    }
                                    catch (Exception ex)
                                    {
                                    }
                                }
                            }
                        }
                    }


                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                throw;
            }

        }


        /// <summary>
        /// Adds each property name under the given type, unless a row with the same name and type
        /// already exists.
        /// </summary>
        public static async Task SaveProperties(List<string> CustomProperties, string type)
        {
            // The catch sits outside the loops, so any error ends the work early: names after the
            // failing one are not saved, and the caller is not told.
            try
            {
                string connectionStringValue = !string.IsNullOrEmpty(connectionString) ? connectionString : connectionStringAcess;
                // This test uses IsNullOrEmpty, so a null SQL string also selects Access here,
                // whereas the other methods compare with "".
                if (!string.IsNullOrEmpty(connectionString))
                {


                    using (var conn = new SqlConnection(connectionString))
                    {
                        await conn.OpenAsync();
                        foreach (var propertiesName in CustomProperties)
                        {
                            // The existence check and the insert run as one batch on the server
                            // for each name.
                            string query = @"IF NOT EXISTS(SELECT TOP 1 PropertiesID FROM [tblPropertiesList] WHERE PropertiesName = @PropertiesName and [PropertiesType] = @PropertiesType)
                                INSERT INTO [dbo].[tblPropertiesList] ([PropertiesName] ,[PropertiesType] ) VALUES(@PropertiesName , @PropertiesType)";

                            using (SqlCommand sqlCmd = new SqlCommand(query, conn))
                            {
                                sqlCmd.Parameters.AddWithValue("@PropertiesName", propertiesName);
                                sqlCmd.Parameters.AddWithValue("@PropertiesType", type);
                                await sqlCmd.ExecuteNonQueryAsync();
                            }
                        }

                        conn.Close();
                    }

                }
                else
                {
                    using (var connection = new OleDbConnection(connectionStringValue))
                    {
                        await connection.OpenAsync();

                        foreach (var propertiesName in CustomProperties)
                        {
                            // For Access, the check and the insert are two separate commands whose
                            // '?' placeholders are bound in the order the parameters are added.
                            string checkQuery = "SELECT COUNT(1) FROM tblPropertiesList WHERE PropertiesName = ? AND PropertiesType = ?";
                            string insertQuery = "INSERT INTO tblPropertiesList (PropertiesName, PropertiesType) VALUES (?, ?)";

                            using (var checkCommand = new OleDbCommand(checkQuery, connection))
                            {
                                checkCommand.Parameters.Add(new OleDbParameter("PropertiesName", propertiesName));
                                checkCommand.Parameters.Add(new OleDbParameter("PropertiesType", type));
                                // The count comes back as an object; 0 means the name-and-type
                                // pair is new and is inserted.
                                int count = Convert.ToInt32(await checkCommand.ExecuteScalarAsync());

                                if (count == 0)
                                {
                                    using (var insertCommand = new OleDbCommand(insertQuery, connection))
                                    {
                                        insertCommand.Parameters.AddWithValue("?", propertiesName);
                                        insertCommand.Parameters.AddWithValue("?", type);
                                        await insertCommand.ExecuteNonQueryAsync();
                                    }
                                }
                            }
                        }

                    }

                }
            }
            catch (Exception ex)
            {

            }

        }

        /// <summary>
        /// Returns the ids of the groups and host groups under the named property as a comma list,
        /// for example "3,7,12", or "" when there are none or on any error.
        /// </summary>
        public static string GetPropertiesGroupIDs(string PropertieName)
        {

            // Picks Access when the SQL string is empty, and the branch below follows the actual
            // connection type.
            string connectionStringValue = (connectionString != "") ? connectionString : connectionStringAcess;

            try
            {
                using (DbConnection conn = connectionString != "" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    conn.Open();


                    // The Access branch builds the comma list in C#, while the SQL Server branch
                    // has STRING_AGG build it inside the query.
                    if (conn is OleDbConnection)
                    {

                        // UNION ALL merges user groups and host groups, and the result column
                        // keeps the name GroupId from the first SELECT, which the reader looks up
                        // below.
                        string query = @"SELECT  GroupId
                             FROM  (SELECT GroupId, PropertiesID FROM tblGroups UNION ALL SELECT HostGroupId, PropertiesID FROM tblHostGroups) AS g
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where PropertiesName = ?)";
                        List<int> groupIds = new List<int>();
                        using (OleDbCommand command = new OleDbCommand(query, conn as OleDbConnection))
                        {
                            // A null name becomes '', which matches only a property with an empty
                            // name.
                            command.Parameters.AddWithValue("?", PropertieName ?? "");
                            using (DbDataReader reader = command.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    groupIds.Add(reader.GetInt32(reader.GetOrdinal("GroupId")));
                                }
                            }
                        }
                        return groupIds.Count > 0 ? string.Join(",", groupIds) : "";
                    }
                    else 
                    {
                        string query = @"SELECT  STRING_AGG(GroupId, ',') AS GroupIds
                             FROM  (SELECT GroupId, PropertiesID FROM tblGroups UNION ALL SELECT HostGroupId, PropertiesID FROM tblHostGroups) AS g
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where [PropertiesName] = @ParameterValue)";

                        using (SqlCommand command = new SqlCommand(query, (SqlConnection)conn))
                        {
                            if (command != null)
                            {
                                command.Parameters.AddWithValue("@ParameterValue", PropertieName);

                                object result = command.ExecuteScalar();
                                // STRING_AGG over no rows gives NULL, which arrives as DBNull and
                                // becomes "". Otherwise the server-built text is returned as it
                                // stands.
                                return (string)((result != null && result != DBNull.Value) ? result : "");
                            }
                        }
                    }
                    return "";
                }
            }
            catch (Exception ex)
            {
                // Connection or query errors end up here as "", the same value returned when
                // nothing matched.
                return "";
            }


        }
        /// <summary>
        /// Order matters: for the user groups and then the host groups, memberships go first while
        /// their groups still exist to be found, then the groups while the property row still exists
        /// for the subquery, and the property row last.
        /// </summary>
        public static async Task DeleteGroups_Map(string PropertiesName)
        {

            // Each step opens its own connection and swallows its own errors, so a failing step
            // does not stop the later ones from running.
            await DeleteCommonFunction(@"delete from tblUserNameGroup where GroupId in (SELECT  GroupId
                             FROM  tblGroups
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where PropertiesName = @ParameterValue))",
                PropertiesName);


            await DeleteCommonFunction(@"delete from tblGroups 
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where PropertiesName = @ParameterValue)",
                PropertiesName);

            await DeleteCommonFunction(@"delete from tblUserNameHostGroup where HostGroupId in (SELECT  HostGroupId
                             FROM  tblHostGroups
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where PropertiesName = @ParameterValue))",
                PropertiesName);

            await DeleteCommonFunction(@"delete from tblHostGroups 
                 where PropertiesID = (select top 1 PropertiesID from tblPropertiesList where PropertiesName = @ParameterValue)",
                PropertiesName);

            await DeleteCommonFunction(@"delete from tblPropertiesList where PropertiesName = @ParameterValue",
                PropertiesName);
        }
        /// <summary>
        /// Removes every group membership of one user, matched on the UserName column, which holds
        /// the numeric user id.
        /// </summary>
        public static async Task DeleteUserMap(int userID)
        {
            await DeleteCommonFunction(@"delete FROM tblUserNameGroup where UserName = @ParameterValue", userID);
        }
        /// <summary>
        /// Removes every host-group membership of one host, matched on the HostName column, which
        /// holds the numeric host id.
        /// </summary>
        public static async Task DeleteHostMap(int hostID)
        {
            await DeleteCommonFunction(@"delete FROM tblUserNameHostGroup where HostName= @ParameterValue", hostID);
        }

        /// <summary>
        /// This statement touches only tblPropertiesList; it issues no delete for groups or
        /// memberships.
        /// </summary>
        public static async Task DeletePropertie(string PropertiesName)
        {
            await DeleteCommonFunction(@"delete FROM tblPropertiesList where PropertiesName = @ParameterValue", PropertiesName);
        }
        public static async Task DeleteCommonFunction(string strQuery, object ParameterValue)
        {

            string connectionStringValue = (connectionString != "") ? connectionString : connectionStringAcess;

            // Errors are swallowed, so callers cannot tell a failed delete from one that matched
            // no rows.
            try
            {
                using (DbConnection conn = connectionString != "" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    await conn.OpenAsync();

                    using (DbCommand command = connectionString != "" ? new SqlCommand(strQuery, conn as SqlConnection) : (DbCommand)new OleDbCommand(strQuery, conn as OleDbConnection))
                    {

                        if (command is SqlCommand sqlCommand)
                        {

                            sqlCommand.Parameters.AddWithValue("@ParameterValue", ParameterValue);
                        }
                        else if (command is OleDbCommand oleDbCommand)
                        {

                            oleDbCommand.Parameters.AddWithValue("@ParameterValue", ParameterValue);
                        }
                        await command.ExecuteNonQueryAsync();
                    }
                    conn.Close();
                }
            }
            catch (Exception ex)
            {

            }
        }


        /// <summary>
        /// Runs caller-supplied SQL text and returns every result set. Fill opens the closed
        /// connection itself and closes it again, so no Open call appears here.
        /// </summary>
        public static DataSet GetDataSetFromQuery(string query)
        {
            var connectionStringValue = (connectionString != "") ? connectionString : connectionStringAcess;
            try
            {
                using (DbConnection connection = connectionString != "" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    using (DbCommand command = connectionString != "" ? new SqlCommand(query, connection as SqlConnection) : (DbCommand)new OleDbCommand(query, connection as OleDbConnection))
                    {

                        using (DbDataAdapter adapter = connectionString != "" ? new SqlDataAdapter(command as SqlCommand) : (DbDataAdapter)new OleDbDataAdapter(command as OleDbCommand))
                        {
                            DataSet dataSet = new DataSet();
                            adapter.Fill(dataSet);
                            return dataSet;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure yields an empty DataSet with no tables.
                return new DataSet();
            }
        }

        /// <summary>
        /// Looks up a property id by name on the caller's open connection. 0 means the property was
        /// not found or the lookup failed.
        /// </summary>
        private static async Task<int> GetPropertiesIdAsync(DbConnection conn, string PropertiesName)
        {
            string query = "select top 1 PropertiesID from tblPropertiesList where PropertiesName = @ParameterValue";

            try
            {
                object result = await GetvaluesFromDB(conn, query, PropertiesName);
                // On failure GetvaluesFromDB returns a bare object, which Convert.ToInt32 cannot
                // convert. The resulting exception lands in the catch and also becomes 0.
                return (result != null && result != DBNull.Value) ? Convert.ToInt32(result) : 0;
            }
            catch (Exception ex)
            {
                return 0;
            }
        }



        /// <summary>
        /// Type "User" searches tblGroups; any other value searches tblHostGroups.
        /// </summary>
        private static async Task<int> GetGroupIdAsync(DbConnection conn, string GroupName, string Type)
        {
            string query = "";
            if (Type == "User")
                query = "SELECT TOP 1 GroupId FROM tblGroups WHERE GroupName = @ParameterValue";
            else
                query = "SELECT TOP 1 HostGroupId FROM tblHostGroups WHERE HostGroupName = @ParameterValue";

            try
            {
                object result = await GetvaluesFromDB(conn, query, GroupName);
                // No row gives null and a NULL id gives DBNull; both become 0, which the map
                // methods read as "create the group".
                return (result != null && result != DBNull.Value) ? Convert.ToInt32(result) : 0;
            }
            catch (Exception ex)
            {
                return 0;
            }
        }





        /// <summary>
        /// Returns the id of the membership row that links the group to the user or host, or 0 when
        /// none exists or the query fails. The map methods insert only on 0.
        /// </summary>
        private static async Task<int> GetUserGroupIdAsync(DbConnection conn, int groupId, int userId, string Type)
        {
            string query = "";
            if (Type == "User")
                query = "SELECT TOP 1 UserGroupID as ID FROM tblUserNameGroup WHERE GroupId = @GroupId AND UserName = @UserId";
            else
                query = "SELECT TOP 1 UserNameHostGroupID as ID FROM tblUserNameHostGroup WHERE HostGroupId = @GroupId AND HostName = @UserId";

            try
            {
                using (DbCommand command = connectionString != "" ? new SqlCommand(query, conn as SqlConnection)
             : (DbCommand)new OleDbCommand(query, conn as OleDbConnection))
                {

                    if (command is SqlCommand sqlCommand)
                    {
                        sqlCommand.Parameters.AddWithValue("@GroupId", groupId);
                        sqlCommand.Parameters.AddWithValue("@UserId", userId);
                    }
                    else if (command is OleDbCommand oleDbCommand)
                    {
                        // These are added in placeholder order, GroupId then UserId, which OleDb's
                        // positional binding depends on.
                        oleDbCommand.Parameters.AddWithValue("@GroupId", groupId);
                        oleDbCommand.Parameters.AddWithValue("@UserId", userId);
                    }
                    object result = await command.ExecuteScalarAsync();
                    return (result != null && result != DBNull.Value) ? Convert.ToInt32(result) : 0;
                }
            }
            catch (Exception ex)
            {
                return 0;
            }
        }

        public static async Task<object> GetvaluesFromDB(DbConnection conn, string strQuery, object ParameterValue)
        {
            try
            {
                // The command class is chosen from connectionString, not from conn, so conn must
                // come from the same empty-string test for the cast to give a usable connection.
                using (DbCommand command = connectionString != "" ? (DbCommand)new SqlCommand(strQuery, conn as SqlConnection)
                 : new OleDbCommand(strQuery, conn as OleDbConnection))
                {
                    if (command is SqlCommand sqlCommand)
                    {

                        sqlCommand.Parameters.AddWithValue("@ParameterValue", ParameterValue);
                    }
                    else if (command is OleDbCommand oleDbCommand)
                    {

                        oleDbCommand.Parameters.AddWithValue("@ParameterValue", ParameterValue);
                    }

                    // Returns null when the query yields no rows and DBNull when the first value
                    // is NULL; the callers check for both.
                    return await command.ExecuteScalarAsync();
                }
            }
            catch (Exception ex)
            {
                // The error result is a plain object rather than null, so callers must be ready
                // for a value that does not convert to a number.
                return new object();
            }
        }

        /// <summary>
        /// Opens a connection for one query and maps each row through mapFunction. "Sql" selects
        /// SQL Server, and any other value selects Access.
        /// </summary>
        public static async Task<List<T>> GetDataAsync<T>(string query, string databaseType, Func<DbDataReader, T> mapFunction)
        {
            // Created before the try so that rows mapped before a failure survive. If mapping
            // throws on the third row, the first two are returned.
            var results = new List<T>();
            string connectionStringValue = (databaseType == "Sql") ? connectionString : connectionStringAcess;

            try
            {
                using (DbConnection connection = databaseType == "Sql" ? new SqlConnection(connectionStringValue) : (DbConnection)new OleDbConnection(connectionStringValue))
                {
                    await connection.OpenAsync();

                    using (DbCommand command = databaseType == "Sql" ? new SqlCommand(query, connection as SqlConnection) : (DbCommand)new OleDbCommand(query, connection as OleDbConnection))
                    {
                        using (DbDataReader reader = await command.ExecuteReaderAsync())
                        {
                            while (await reader.ReadAsync())
                            {
                                results.Add(mapFunction(reader));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }
            // After an error this is whatever was mapped so far, possibly an empty list.
            return results;
        }

    }

    static class Program
    {
        /// <summary>
        ///  The main entry point for the application.
        /// </summary>
        static void Main()
        {
            // The three calls run in this order, each waited on before the next starts. An
            // exception from any of them is rethrown by GetResult and ends the program.
            GraphHelper.InitializeGraphClient();
            GraphHelper.GetUsersMapGroupsAsync().GetAwaiter().GetResult();
            GraphHelper.GetDeviceMapGroupsAsync().GetAwaiter().GetResult();
        }
    }
}
