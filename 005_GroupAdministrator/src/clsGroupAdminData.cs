/*
 * Reads and edits tables for applications, servers, users and hosts. Each kind has a name table, a
 * group table and a link table, and a wildcard table holds rows that name groups. Read methods go
 * through ExcecuteDataSet on a Database of its own, outside any transaction. Each name list also
 * replaces a static DataSet that a junction delete later searches for a name's ID, so that list
 * must be loaded first. Write methods run every command in the caller's transaction and rethrow
 * failures. Add-or-update methods choose insert or update by counting rows that match the "hidden"
 * arguments, which carry the values before an edit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Data.Common;

namespace Group_Administrator
{
    /// <summary>
    /// All queries for the tool live in this one class. An instance keeps only the default Database
    /// and a scratch provider name. The four cached name lists are static, so every instance in the
    /// process shares them. Statements are built as text, passed through the helpers at the end of
    /// the class, and run either on a fresh Database (reads) or on the caller's Database and
    /// transaction (writes).
    /// </summary>
    public class clsGroupAdminData
    {
        /// <summary>
        /// Built from the default connection settings when the instance is created. Read methods
        /// use it only to learn the provider type, because ExcecuteDataSet opens a Database of its
        /// own. Every write method takes a parameter that is also named db and hides this field, so
        /// writes always go through the caller's Database and transaction, never through this one.
        /// </summary>
        Database db = DatabaseFactory.CreateDatabase();

        #region ApplicationName

        /// <summary>
        /// Holds the last result of GetAppNameList and is shared by every instance.
        /// DeleteAppGroupsJunction searches its first table to turn an application name into its
        /// AppID. A new DataSet has no tables, so that lookup throws until GetAppNameList has run
        /// once. Applications added after the last load are not found there.
        /// </summary>
        public static DataSet dstblApp = new DataSet();
        /// <summary>
        /// Scratch copy of the provider factory's type name. Every method that branches on it
        /// assigns it first, so a value left behind by an earlier call never decides the text of a
        /// later query.
        /// </summary>
        string strProvider = string.Empty;
        
        /// <summary>
        /// Method to Get Application Name List
        /// </summary>
        public DataSet GetAppNameList()
        {
          
            try
            {
                string strQuery = string.Empty;
                // AppID is loaded along with the visible columns so that the cached copy can later
                // turn a name into the numeric ID that tblAppGroupsJunction stores in its AppName
                // column.
                strQuery = "SELECT AppName,Description,MaxLic,AppID FROM tblAppName ORDER BY AppName";
                // Replaces the shared cache instead of merging into it, so a later junction delete
                // sees exactly the rows of this load and nothing older.
                dstblApp = ExcecuteDataSet(strQuery, "GetAppNameList");
                return dstblApp;
            }
            catch (Exception)
            {
                // No handling happens here: the provider's exception reaches the caller unchanged,
                // and the cache keeps its previous value because the assignment above never ran.
                throw;
            }
        }

        /// <summary>
        /// Method to Get Application Group List
        /// </summary>
        public DataSet GetAppGroupList()
        {
            string strQuery = string.Empty;
            strQuery = "SELECT AppGroupName,Description,MaxLic FROM tblAppGroups ORDER BY AppGroupName";
            // Not cached. Application links store the group as its name, so nothing in this class
            // has to look up a group ID.
            return ExcecuteDataSet(strQuery, "GetAppGroupList");
        }

        /// <summary>
        /// Method to Get Application and Application Group List
        /// </summary>
        public DataSet GetAppGroupJunctionList()
        {
            string strQuery = string.Empty;
            // Object.ToString on the factory gives its type's full name, which is compared with
            // the OLE DB factory's name. Any other provider gets the SQL Server text in the
            // methods where the two texts differ.
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // Both branches build the same text. The link table's AppName column holds AppID,
                // so the join compares IDs. The LEFT JOIN gives one row per link and a single row
                // with a null group for an application without links. Example: AppID 3 linked to
                // "Tools" and "Office" gives two rows for that name.
                strQuery = "SELECT tblAppName.AppName,tblAppGroupsJunction.AppGroupName " +
                 "FROM tblAppName LEFT JOIN tblAppGroupsJunction ON tblAppName.AppID = tblAppGroupsJunction.AppName " +
                 "ORDER BY tblAppName.AppName";
            }
            else
            {
                 strQuery = "SELECT tblAppName.AppName,tblAppGroupsJunction.AppGroupName " +
                 "FROM tblAppName LEFT JOIN tblAppGroupsJunction ON tblAppName.AppID = tblAppGroupsJunction.AppName " +
                 "ORDER BY tblAppName.AppName";
            }
            return ExcecuteDataSet(strQuery, "GetAppGroupJunctionList");
        }

        /// <summary>
        /// Lists only applications that have no link at all. It adds an empty AppGroupName column
        /// so the rows have the same two columns as the joined list from GetAppGroupJunctionList,
        /// and a caller can show or merge both alike.
        /// </summary>
        public DataSet GetAppGroupJunctionListFiltered()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // AppID is compared with the link table's AppName column because that column
                // stores application IDs, not names. An application with several links is excluded
                // as soon as any one of them matches.
                strQuery = "SELECT AppName,'' AS AppGroupName FROM tblAppName WHERE AppID NOT IN " +
                              "(SELECT AppName FROM tblAppGroupsJunction) ORDER BY AppName";
            }
            else
            {
                 strQuery = "SELECT AppName,'' AS AppGroupName FROM tblAppName WHERE AppID NOT IN " +
                              "(SELECT AppName FROM tblAppGroupsJunction) ORDER BY AppName";
            }
            return ExcecuteDataSet(strQuery, "GetAppGroupJunctionList");
        }
       

        /// <summary>
        /// Method to Insert / Update Application Name
        /// </summary>
        public bool AddUpdateAppName(Database db, DbTransaction transaction, string strAppName, string strAppDesc, int MaxLic, string strAppNameHidden)
        {
            // Writes one tblAppName row inside the caller's transaction and returns true unless a
            // statement throws. strAppNameHidden is the name before editing. Empty means a
            // brand-new entry. Otherwise the stored row with that name is renamed and updated, or
            // a new row is inserted if the old one is no longer there.
            string strQuery = string.Empty;
            DbCommand dbcmd;
            DbParameter dbparameter;

            try
            {
                // Only the exact empty string skips the existence check and goes straight to the
                // INSERT in the else branch. A null hidden name differs from string.Empty and so
                // takes this branch.
                if (strAppNameHidden != string.Empty)
                {
                    // Counts rows under the old name. The count, not the new name, decides between
                    // INSERT and UPDATE. Renaming "Editor" to "Writer" finds 1 row for "Editor"
                    // and updates it. Checking "Writer" instead would wrongly send the edit to an
                    // insert.
                    strQuery = "SELECT Count(AppName) FROM tblAppName WHERE AppName=@AppNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@AppNameHidden"; dbparameter.Value = strAppNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    // Passing the transaction makes the count see rows written by earlier steps of
                    // the same unit of work, such as a row inserted moments before by another call
                    // in this class.
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A DBNull result or a zero count falls back to inserting under the new name.
                    // An edit whose old row was deleted in the meantime therefore still ends with
                    // a row for the new name.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblAppName (AppName,Description,MaxLic) VALUES(@AppName,@Description,@MaxLic)";
                    }
                    else
                    {
                        // Renaming in place keeps AppID unchanged. The link table stores AppID, so
                        // existing group links follow the renamed application without any further
                        // statement.
                        strQuery = "UPDATE  tblAppName SET AppName=@AppName,Description=@Description,MaxLic=@MaxLic WHERE AppName=@AppNameHidden";
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);
                    // A fresh command is built because the count command's text and parameter list
                    // belong to the previous statement and cannot be reused for the write.
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppName"; dbparameter.Value = strAppName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strAppDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32;  dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppNameHidden"; dbparameter.Value = strAppNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    // Only one of INSERT or UPDATE runs. Nothing is committed here; the caller
                    // owns the transaction and decides when its changes become permanent.
                    db.ExecuteNonQuery(dbcmd, transaction);

                }
                else
                {
                    // New entry: the name is inserted without first looking for an existing row of
                    // that name. Whether a repeated name is refused is left to the table itself.
                    strQuery = "INSERT INTO tblAppName (AppName,Description,MaxLic) VALUES(@AppName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppName"; dbparameter.Value = strAppName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strAppDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                }
            }
            catch (Exception ex)
            {
                // Any failure goes back to the caller, who can roll back the transaction. The
                // return value never reports a partial result.
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Application Group
        /// </summary>
        public bool AddUpdateAppGroupName(Database db, DbTransaction transaction, string strAppGroup, string strAppGroupDesc, int MaxLic, string strAppGroupHidden)
        {
            // Follows the same insert-or-rename scheme as AddUpdateAppName. Group names, though,
            // are stored as text in tblWildcard and tblAppGroupsJunction, so a rename also
            // rewrites the name there, in the same transaction, right after the group row itself.
            string strQuery = string.Empty;
            // Stays empty unless the rename branch runs. Whether it is empty later decides if the
            // wildcard and link rows are rewritten at all.
            string strQueryAppGroupResults = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                if (strAppGroupHidden != string.Empty)
                {
                    // The old name decides the path. A count of 1 for hidden "Tools" renames that
                    // row; a count of 0 inserts the new name as a fresh group.
                    strQuery = "SELECT Count(AppGroupName) FROM tblAppGroups WHERE AppGroupName=@AppGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@AppGroupNameHidden"; dbparameter.Value = strAppGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblAppGroups (AppGroupName,Description,MaxLic) VALUES(@AppGroupName,@Description,@MaxLic)";
                    }
                    else
                    {
                        // The group row is renamed first. The two dependent updates below run only
                        // after it succeeds, because an exception here skips them.
                        strQuery = "UPDATE  tblAppGroups SET AppGroupName=@AppGroupName,Description=@Description,MaxLic=@MaxLic WHERE AppGroupName=@AppGroupNameHidden";
                        // Application groups appear in tblWildcard with ItemType 'Feature'. Only
                        // those rows follow the rename; rows of other item types that happen to
                        // carry the same group text keep it.
                        strQueryAppGroupResults = "UPDATE tblWildcard SET ItemGroup=@AppGroupName WHERE ItemGroup=@AppGroupNameHidden AND ItemType='Feature'";
                        // Prefixed here, so the command built from it below runs as is, without
                        // another call to SetLanguageToQuery.
                        strQueryAppGroupResults = SetLanguageToQuery(db, strQueryAppGroupResults);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strAppGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupNameHidden"; dbparameter.Value = strAppGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                    // Non-empty only after the UPDATE branch. An insert of a new group, or an edit
                    // that fell back to an insert, therefore never touches wildcard or link rows.
                    if (strQueryAppGroupResults != string.Empty)
                    {
                        // Binds the new name to replace the old one in ItemGroup. Example: hidden
                        // "Tools", new "Office" moves every Feature wildcard row from "Tools" to
                        // "Office".
                        dbcmd = db.GetSqlStringCommand(strQueryAppGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupNameHidden"; dbparameter.Value = strAppGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        db.ExecuteNonQuery(dbcmd, transaction);

                        // The link table stores the group by name. Without this update the links
                        // would keep the old name and no longer join to the renamed row in
                        // tblAppGroups.
                        strQueryAppGroupResults = " UPDATE tblAppGroupsJunction SET AppGroupName=@AppGroupName WHERE AppGroupName=@AppGroupNameHidden ";
                        strQueryAppGroupResults = SetLanguageToQuery(db, strQueryAppGroupResults);
                        dbcmd = db.GetSqlStringCommand(strQueryAppGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupNameHidden"; dbparameter.Value = strAppGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        // The group row, the wildcard rows and the links all share the caller's
                        // transaction, so a failure in any one of the three can be rolled back as
                        // a single unit.
                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else
                {
                    // New group: inserted without an existence check, and no dependent rows are
                    // touched.
                    strQuery = "INSERT INTO tblAppGroups (AppGroupName,Description,MaxLic) VALUES(@AppGroupName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strAppGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Application and Application Group
        /// </summary>
        public bool AddUpdateAppGroupsJunction(Database db, DbTransaction transaction, string strAppName, string strAppGroup, string strAppGroupHidden)
        {
            // Moves, removes or adds one application-to-group link. strAppGroup is the group now
            // chosen and strAppGroupHidden the one the application had. Whether each is empty
            // selects one of four cases below. The values are written into the SQL as quoted
            // literals instead of parameters, so they are escaped first.
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            // "None" is the choice for no group and is turned into the empty string. It is
            // compared before escaping, which leaves that word unchanged.
            if (strAppGroup == "None")
            {
                strAppGroup = string.Empty;
            }
            // Each value lands inside a '...' literal below, so its single quotes are doubled
            // first. A null value stays null, and C# concatenation then adds it as empty text.
            strAppName = EscapeSqlLiteral(strAppName);
            strAppGroup = EscapeSqlLiteral(strAppGroup);
            strAppGroupHidden = EscapeSqlLiteral(strAppGroupHidden);
            try
            {
                DbCommand dbcmd;
                // Case 1: a group is chosen now and one existed before, so the existing link is
                // moved from the old group to the new one.
                if ((strAppGroup != string.Empty) && (strAppGroupHidden != string.Empty))
                {
                    // Checks whether the application is already linked to the new group. The
                    // subquery turns the name into AppID; an unknown name yields NULL, which
                    // matches no link and gives a count of 0.
                    strQuery = "SELECT Count(AppName) FROM tblAppGroupsJunction WHERE AppName= (select top 1 AppID from tblAppName where AppName = '" + strAppName + "') AND AppGroupName='" + strAppGroup + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A DBNull result or a non-zero count returns at once without writing. This
                    // also covers picking the same group again: going from "Tools" to "Tools"
                    // finds the existing link and changes nothing.
                    if (objOut.Equals(DBNull.Value) || !objOut.Equals(0))
                    {
                        return true;//exit if AppName and AppGroupName is reused 
                    }
                    else
                    {
                        // The UPDATE syntax depends on the provider: the OLE DB text joins to the
                        // name table, while the other text resolves the ID with subqueries.
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            // The join finds the link through AppID. Setting agj.AppName to
                            // an.AppID writes back the same ID, so only the group column really
                            // changes, and only for the link that held the old group.
                            strQuery = "update tblAppGroupsJunction as agj Inner join tblAppName as an on an.AppID = agj.AppName set agj.AppName = an.AppID, agj.AppGroupName ='" + strAppGroup + "' where agj.AppGroupName='" + strAppGroupHidden + "' and an.AppName ='" + strAppName + "'";
                        }
                        else
                        {
                            // Both subqueries resolve the application name with TOP 1, so when
                            // several rows share a name a single AppID is used. The WHERE clause
                            // limits the change to the link in the old group.
                            strQuery = "UPDATE tblAppGroupsJunction set AppName=(select top 1 AppID from tblAppName where AppName = '" + strAppName + "'), AppGroupName ='" + strAppGroup + "' where AppName= (select top 1 AppID from tblAppName where AppName = '" + strAppName + "') AND AppGroupName='" + strAppGroupHidden + "'";
                        }
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbcmd = db.GetSqlStringCommand(strQuery);
                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else if ((strAppGroup == string.Empty) && (strAppGroupHidden != string.Empty))
                {
                    // Case 2: the group was cleared ("None" or empty) while one existed, so only
                    // that one link is deleted. Links of the same application to other groups
                    // stay.
                    strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppName= (select top 1 AppID from tblAppName where AppName ='" + strAppName + "' )AND AppGroupName='" + strAppGroupHidden + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((strAppGroup != string.Empty) && (strAppGroupHidden == string.Empty))
                {
                    // Case 3: a group is chosen and none was recorded before. The count guards
                    // against adding a second identical link.
                    strQuery = "SELECT Count(AppName) FROM tblAppGroupsJunction WHERE AppName= (select top 1 AppID from tblAppName where AppName = '" + strAppName + "') AND AppGroupName='" + strAppGroup + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        // INSERT ... SELECT reads AppID from tblAppName. When no application has
                        // that name, the SELECT returns no row and nothing is inserted, without an
                        // error.
                        strQuery = "INSERT INTO tblAppGroupsJunction (AppName,AppGroupName) select top 1 AppID,'" + strAppGroup + "'from tblAppName where AppName ='" + strAppName + "'";
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            strQuery = "update tblAppGroupsJunction as agj Inner join tblAppName as an on an.AppID = agj.AppName set agj.AppName = an.AppID, agj.AppGroupName ='" + strAppGroup + "' where agj.AppGroupName='" + strAppGroupHidden + "' and an.AppName ='" + strAppName + "'";
                        }
                        else
                        {
                            strQuery = "UPDATE tblAppGroupsJunction set AppName=(select top 1 AppID from tblAppName where AppName = '" + strAppName + "'), AppGroupName ='" + strAppGroup + "' where AppName= (select top 1 AppID from tblAppName where AppName = '" + strAppName + "') AND AppGroupName='" + strAppGroupHidden + "'";
                        }
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((strAppGroup == string.Empty) && (strAppGroupHidden == string.Empty))
                {
                    // Case 4: no group before and none now, so there is nothing to write.
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            // Reached after the update of case 1, the delete of case 2 or the write of case 3.
            // Every path that does not throw returns true, including the early exits that changed
            // nothing.
            return true;

        }

        /// <summary>
        /// Method to Delete Application Name from Appname and Junction Table
        /// </summary>
        public bool DeleteAppName(Database db, DbTransaction transaction, string strAppName)
        {
            // Removes an application and its links with two statements in the caller's
            // transaction. The links go first and the name row second, so no link is left pointing
            // at an AppID whose row is gone.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            

            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // The OLE DB form deletes from the link table through a join on AppID, choosing
                // links by the application's name.
                strQuery = "DELETE tblAppGroupsJunction.* FROM tblAppName INNER JOIN tblAppGroupsJunction ON tblAppName.AppID = tblAppGroupsJunction.AppName " +
                    "Where tblAppName.AppName = @AppName";
            }
            else
            {
                // The T-SQL batch stores the AppID in a variable before deleting. If no row has
                // the name, @AppId stays NULL and the DELETE matches nothing. If several rows
                // share the name, the assignment keeps the ID of one of them, so the links of the
                // others are not removed here.
                strQuery = "DECLARE @AppId INT "+
                        " SELECT @AppId=AppId FROM tblAppName Where AppName = @AppName " +
                        "DELETE FROM tblAppGroupsJunction Where AppName = @AppId";
            }
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                // One string parameter, @AppName, serves whichever of the two texts was chosen.
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppName"; dbparameter.Value = strAppName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                // Runs only after the links are gone. A name with no row deletes nothing here, and
                // true is still returned.
                strQuery = "DELETE FROM tblAppName WHERE AppName=@AppName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);
                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppName"; dbparameter.Value = strAppName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Application Group and in Junction Table
        /// </summary>
        public bool DeleteAppGroup(Database db, DbTransaction transaction, string strAppGroup)
        {
            // Links store the group name directly, so both deletes match on the same parameter
            // value: the link rows first, then the group row.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;

            strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppGroupName=@AppGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                strQuery = "DELETE  FROM tblAppGroups WHERE AppGroupName=@AppGroupName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);
                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;


            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Application and Application Group in Junction Table
        /// </summary>
        public bool DeleteAppGroupsJunction(Database db, DbTransaction transaction, string strAppName, string strAppGroup)
        {
            // Turns the application name into its AppID by searching the cached dstblApp, because
            // the link table's AppName column holds IDs. If the name is not in the cache, the name
            // itself is bound unchanged.
            string strAppID = string.Empty;
            foreach (var row in dstblApp.Tables[0].AsEnumerable().Where(p => p.Field<string>("AppName") == strAppName).
                          Select(p => new { AppID = p.Field<int>("AppID") }))
            {
                strAppID = row.AppID.ToString();
                // Stops after the first match. A name listed twice uses the ID of whichever row
                // comes first in the cached order, which is sorted by AppName.
                break;
            }
            if (!string.IsNullOrEmpty(strAppID))
            {
                // Example: "Editor" cached with AppID 7 is replaced by "7", which is then bound
                // below as a string parameter.
                strAppName = strAppID;
            }

            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            // Deletes only the one link that pairs this ID with the given group name. Other links
            // of the application, and the group row itself, stay.
            strQuery = "DELETE FROM tblAppGroupsJunction WHERE AppName=@AppName AND AppGroupName=@AppGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppName"; dbparameter.Value = strAppName;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@AppGroupName"; dbparameter.Value = strAppGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }
        #endregion

        #region ServerName

        /// <summary>
        /// Server counterpart of dstblApp: the last GetServerNameList result, shared by all
        /// instances. It has no tables until that method has run, and DeleteServerGroupsJunction
        /// reads it to find a ServerID.
        /// </summary>
        public static DataSet dstblServer = new DataSet();        

        /// <summary>
        /// Method to Get Server Name List
        /// </summary>
        public DataSet GetServerNameList()
        {
            string strQuery = string.Empty;
            // ServerID is loaded so the cache can map names to the IDs that
            // tblServerGroupsJunction stores in its ServerName column.
            strQuery = "SELECT ServerName,Description,MaxLic,ServerID FROM tblServerNames ORDER BY ServerName";
            dstblServer = ExcecuteDataSet(strQuery, "GetServerNameList");
            return dstblServer;
        }

        /// <summary>
        /// Method to Get Server Group List
        /// </summary>
        public DataSet GetServerGroupList()
        {
            string strQuery = string.Empty;
            // Server groups are returned without caching, because server links store the group by
            // name.
            strQuery = "SELECT  ServerGroupName,Description,MaxLic FROM tblServerGroups ORDER BY ServerGroupName";
            return ExcecuteDataSet(strQuery, "GetServerGroupList");
        }

        /// <summary>
        /// Method to Get Server and Server Group List
        /// </summary>
        public DataSet GetServerGroupJunctionList()
        {
            string strQuery = string.Empty;
            // The provider name is read here, but both branches below hold the same query.
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // Joins on ServerID because the link table's ServerName column holds IDs. A server
                // without links still appears once, with a null group, thanks to the LEFT JOIN.
                strQuery = "SELECT tblServerNames.ServerName, tblServerGroupsJunction.ServerGroupName " +
                 "FROM tblServerNames LEFT JOIN tblServerGroupsJunction ON tblServerNames.ServerID = tblServerGroupsJunction.ServerName " +
                 "ORDER BY tblServerNames.ServerName";
            }
            else
            {
                strQuery = "SELECT tblServerNames.ServerName, tblServerGroupsJunction.ServerGroupName " +
                 "FROM tblServerNames LEFT JOIN tblServerGroupsJunction ON tblServerNames.ServerID = tblServerGroupsJunction.ServerName " +
                 "ORDER BY tblServerNames.ServerName";

            }
            return ExcecuteDataSet(strQuery, "GetServerGroupJunctionList");
        }

        /// <summary>
        /// Lists servers that have no link at all, with an empty ServerGroupName column so the rows
        /// have the same shape as the joined list.
        /// </summary>
        public DataSet GetServerGroupJunctionListFiltered()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();

            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // ServerID is compared with the link table's ServerName column, which holds server
                // IDs. A single matching link is enough to leave a server out.
                strQuery = "SELECT ServerName,'' AS ServerGroupName FROM tblServerNames WHERE ServerID NOT IN " +
                              "(SELECT ServerName FROM tblServerGroupsJunction) ORDER BY ServerName";
            }
            else
            {
                strQuery = "SELECT ServerName,'' AS ServerGroupName FROM tblServerNames WHERE ServerID NOT IN " +
                              "(SELECT ServerName FROM tblServerGroupsJunction) ORDER BY ServerName";
            }

            return ExcecuteDataSet(strQuery, "GetServerGroupJunctionList");
        }

        /// <summary>
        /// Method to Insert / Update Server Name
        /// </summary>
        public bool AddUpdateServerName(Database db, DbTransaction transaction, string strServerName, string strServerDesc, int MaxLic, string strServerNameHidden)
        {
            // Insert-or-rename for tblServerNames on the caller's transaction. The path is chosen
            // by counting rows under the old name in strServerNameHidden; an empty hidden name
            // means a new server.
            string strQuery = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                // A non-empty old name sends even an unchanged name through the count. Saving
                // "srv" with hidden "srv" counts 1 and runs an UPDATE that only rewrites the
                // description and MaxLic.
                if (strServerNameHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ServerName) FROM tblServerNames WHERE ServerName=@ServerNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@ServerNameHidden"; dbparameter.Value = strServerNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A zero count or a DBNull result inserts under the new name, even though an
                    // old name was given.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblServerNames (ServerName,Description,MaxLic) VALUES(@ServerName,@Description,@MaxLic)";
                    }
                    else
                    {
                        // Renaming keeps ServerID, and links store that ID, so the server's group
                        // links need no update.
                        strQuery = "UPDATE  tblServerNames SET ServerName=@ServerName,Description=@Description,MaxLic=@MaxLic WHERE ServerName=@ServerNameHidden";
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerName"; dbparameter.Value = strServerName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strServerDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerNameHidden"; dbparameter.Value = strServerNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else
                {
                    // New server row, inserted without checking whether the name already exists.
                    strQuery = "INSERT INTO tblServerNames (ServerName,Description,MaxLic) VALUES(@ServerName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerName"; dbparameter.Value = strServerName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strServerDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Server Group
        /// </summary>
        public bool AddUpdateServerGroupName(Database db, DbTransaction transaction, string strServerGroup, string strServerGroupDesc, int MaxLic, string strServerGroupHidden)
        {
            // Works like AddUpdateAppGroupName for server groups. A rename updates
            // tblServerGroups, then rewrites the old group name in tblWildcard rows of type
            // 'Server' and in tblServerGroupsJunction, all in the caller's transaction.
            string strQuery = string.Empty;
            string strQueryServerGroupResults = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                if (strServerGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ServerGroupName) FROM tblServerGroups WHERE ServerGroupName=@ServerGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@ServerGroupNameHidden"; dbparameter.Value = strServerGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A zero or DBNull count for the old name inserts a new group row instead of
                    // renaming.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblServerGroups (ServerGroupName,Description,MaxLic) VALUES(@ServerGroupName,@Description,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblServerGroups SET ServerGroupName=@ServerGroupName,Description=@Description,MaxLic=@MaxLic WHERE ServerGroupName=@ServerGroupNameHidden";
                        // Only wildcard rows whose ItemType is 'Server' carry server group names.
                        // Rows of other types with the same text keep it.
                        strQueryServerGroupResults = "UPDATE tblWildcard SET ItemGroup=@ServerGroupName WHERE ItemGroup=@ServerGroupNameHidden AND ItemType='Server'";
                        strQueryServerGroupResults = SetLanguageToQuery(db, strQueryServerGroupResults);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@Description"; dbparameter.Value = strServerGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.Int32;
                    dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupNameHidden"; dbparameter.Value = strServerGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                    // Set only when the rename branch ran. Inserts leave wildcard and link rows
                    // untouched.
                    if (strQueryServerGroupResults != string.Empty)
                    {
                        dbcmd = db.GetSqlStringCommand(strQueryServerGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupNameHidden"; dbparameter.Value = strServerGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        db.ExecuteNonQuery(dbcmd, transaction);

                        // Server links hold the group name as text. This update keeps them joined
                        // to the renamed group; without it they would still carry the old name.
                        strQueryServerGroupResults = " UPDATE tblServerGroupsJunction SET ServerGroupName=@ServerGroupName WHERE ServerGroupName=@ServerGroupNameHidden ";
                        strQueryServerGroupResults = SetLanguageToQuery(db, strQueryServerGroupResults);
                        dbcmd = db.GetSqlStringCommand(strQueryServerGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupNameHidden"; dbparameter.Value = strServerGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else
                {
                    strQuery = "INSERT INTO tblServerGroups (ServerGroupName,Description,MaxLic) VALUES(@ServerGroupName,@Description,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Description"; dbparameter.Value = strServerGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = MaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Server and Server Group
        /// </summary>
        public bool AddUpdateServerGroupsJunction(Database db, DbTransaction transaction, string strServerName, string strServerGroupName, string strServerGroupNameHidden)
        {
            // Server version of the link editor. "None" becomes empty, names are escaped for the
            // quoted literals, and whether the new and old group names are empty picks one of four
            // outcomes: update, delete, insert or nothing.
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            if (strServerGroupName == "None")
            {
                strServerGroupName = string.Empty;
            }
            strServerName = EscapeSqlLiteral(strServerName);
            strServerGroupName = EscapeSqlLiteral(strServerGroupName);
            strServerGroupNameHidden = EscapeSqlLiteral(strServerGroupNameHidden);
            try
            {
                DbCommand dbcmd;
                if ((strServerGroupName != string.Empty) && (strServerGroupNameHidden != string.Empty))
                {
                    // The server name is resolved to its serverID through a TOP 1 subquery. The
                    // square brackets only quote the table name, and an unknown server gives NULL,
                    // which counts 0.
                    strQuery = "SELECT Count(ServerName) FROM tblServerGroupsJunction WHERE ServerName= (select top 1 serverID from [tblServerNames] where ServerName ='" + strServerName + "') AND ServerGroupName='" + strServerGroupName + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // Already linked to the new group, or a DBNull result: return without writing.
                    // This also covers choosing the old group again.
                    if (objOut.Equals(DBNull.Value) || !objOut.Equals(0))
                    {
                        return true;
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            // The OLE DB form updates through a join on ServerID. Servername is
                            // set back to the same ServerID, so only the group column changes.
                            strQuery = "update tblServerGroupsJunction as sgj Inner join tblServerNames as sn on sn.ServerID = sgj.Servername set sgj.Servername =sn.ServerID, sgj.servergroupname='" + strServerGroupName + "' where sgj.servergroupname='" + strServerGroupNameHidden + "' and sn.servername ='" + strServerName + "'";
                        }
                        else
                        {
                            // The SQL Server form moves the single link of this server's ID from
                            // the old group to the new one, resolving the ID twice with TOP 1.
                            strQuery = " UPDATE  tblServerGroupsJunction SET ServerName=  (select top 1 serverID from [tblServerNames] where ServerName = '" + strServerName + "'), ServerGroupName= '" + strServerGroupName + "' WHERE ServerName= (select top 1 serverID from [tblServerNames] where ServerName = '" + strServerName + "') AND ServerGroupName='" + strServerGroupNameHidden + "'";
                        }
                        strQuery = SetLanguageToQuery(db, strQuery);
                        dbcmd = db.GetSqlStringCommand(strQuery);
                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else if ((strServerGroupName == string.Empty) && (strServerGroupNameHidden != string.Empty))
                {
                    // Removes only this server's link to the old group. Its links to other groups
                    // stay.
                    strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerName= (select top 1 serverID from [tblServerNames] where ServerName ='" + strServerName + "') AND ServerGroupName='" + strServerGroupNameHidden + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((strServerGroupName != string.Empty) && (strServerGroupNameHidden == string.Empty))
                {
                    // Case of a first group for the server. The count prevents a second identical
                    // link from being inserted.
                    strQuery = "SELECT Count(ServerName) FROM tblServerGroupsJunction WHERE ServerName= (select top 1 serverID from [tblServerNames] where ServerName ='" + strServerName + "') AND ServerGroupName='" + strServerGroupName + "'";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        // Inserts nothing when no server has that name, because the SELECT then
                        // returns no row to insert.
                        strQuery = "INSERT INTO tblServerGroupsJunction (ServerName,ServerGroupName) select top 1 serverID,'" + strServerGroupName + "' from [tblServerNames] where ServerName = '" + strServerName + "'";
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            strQuery = "update tblServerGroupsJunction as sgj Inner join tblServerNames as sn on sn.ServerID = sgj.Servername set sgj.Servername =sn.ServerID, sgj.servergroupname='" + strServerGroupName + "' where sgj.servergroupname='" + strServerGroupNameHidden + "' and sn.servername ='" + strServerName + "'";
                        }
                        else
                        {
                            strQuery = " UPDATE  tblServerGroupsJunction SET ServerName=  (select top 1 serverID from [tblServerNames] where ServerName = '" + strServerName + "'), ServerGroupName= '" + strServerGroupName + "' WHERE ServerName= (select top 1 serverID from [tblServerNames] where ServerName = '" + strServerName + "') AND ServerGroupName='" + strServerGroupNameHidden + "'";
                        }
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((strServerGroupName == string.Empty) && (strServerGroupNameHidden == string.Empty))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;

        }

        /// <summary>
        /// Method to Delete Server Name from Server name and Junction Table
        /// </summary>
        public bool DeleteServerName(Database db, DbTransaction transaction, string strServerName)
        {            
            // Deletes the server's links, then its row, on the caller's transaction. This order
            // leaves no link holding a ServerID whose row is gone.
            bool bOut = false;
            string strQuery = string.Empty;
            DbCommand dbcmd;
            strProvider = db.DbProviderFactory.ToString();
           

            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // The OLE DB form deletes the link rows that join to server rows of this name.
                strQuery = "DELETE tblServerGroupsJunction.* FROM tblServerNames INNER JOIN tblServerGroupsJunction " +
                    "ON tblServerNames.ServerID = tblServerGroupsJunction.ServerName Where tblServerNames.ServerName = @ServerName";
            }
            else
            {
                // The T-SQL batch is built in three pieces, and the spaces between them keep the
                // statements apart. @ServerID stays NULL when the name is unknown, so no link is
                // deleted in that case.
                strQuery = "DECLARE @ServerID INT ";
                strQuery = strQuery + " SELECT @ServerID=ServerID FROM tblServerNames Where ServerName = @ServerName ";
                strQuery = strQuery + "DELETE FROM tblServerGroupsJunction Where ServerName = @ServerID";
            }
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerName"; dbparameter.Value = strServerName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                // Removes every tblServerNames row with this name. The link delete above handled
                // only the ID the batch variable received.
                strQuery = "DELETE FROM tblServerNames WHERE ServerName=@ServerName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerName"; dbparameter.Value = strServerName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;


            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Server Group and in Junction Table
        /// </summary>
        public bool DeleteServerGroup(Database db, DbTransaction transaction, string strServerGroup)
        {
            // Both deletes match the group name itself: the links first, then the group row, so no
            // link keeps a name that has no group.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;

            strQuery = "DELETE  FROM tblServerGroupsJunction WHERE ServerGroupName=@ServerGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                strQuery = "DELETE FROM tblServerGroups WHERE ServerGroupName=@ServerGroupName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;

            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Server and Server Group in Junction Table
        /// </summary>
        public bool DeleteServerGroupsJunction(Database db, DbTransaction transaction, string strServerName, string strServerGroup)
        {          
            // Looks the server name up in dstblServer to get its ServerID, which the link table
            // stores. With no match, the name is bound as given. GetServerNameList must have run
            // first, or Tables[0] throws.
            string strServerID = string.Empty;
            foreach (var row in dstblServer.Tables[0].AsEnumerable().Where(p => p.Field<string>("ServerName") == strServerName).
                          Select(p => new { ServerID = p.Field<int>("ServerID") }))
            {
                strServerID = row.ServerID.ToString();
                // Only the first cached row with that name is used, and the loop ends there.
                break;
            }
            if (!string.IsNullOrEmpty(strServerID))
            {
                strServerName = strServerID;
            }

            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            strQuery = "DELETE FROM tblServerGroupsJunction WHERE ServerName=@ServerName AND ServerGroupName=@ServerGroupName";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerName"; dbparameter.Value = strServerName;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ServerGroupName"; dbparameter.Value = strServerGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        #endregion

        #region User

        /// <summary>
        /// Last GetUserList result, shared by every instance. DeleteUserNameGroupList reads its
        /// first table to map a user name to its UserID, so GetUserList must run before that
        /// delete.
        /// </summary>
        public static DataSet dstblUser = new DataSet();
       

        /// <summary>
        /// Method to Get User List
        /// </summary>
        public DataSet GetUserList()
        {
  
            string strQuery = string.Empty;
            // Users have three free-text descriptions and no MaxLic column. UserID is loaded so
            // the cache can supply the ID that tblUserNameGroup stores.
            strQuery = "SELECT UserName,UserDescription1,UserDescription2,UserDescription3,UserID FROM tblUserDetails ORDER BY UserName";
            dstblUser = ExcecuteDataSet(strQuery, "GetUserList");
            return dstblUser;
        }

        /// <summary>
        /// Method to Get User Group List
        /// </summary>
        public DataSet GetUserGroupList()
        {
            string strQuery = string.Empty;
            // User groups also have a numeric GroupId, which tblUserNameGroup stores instead of
            // the name. That is why the user link methods look the ID up first.
            strQuery = "SELECT GroupName,GroupDescription,MaxLic FROM tblGroups ORDER BY GroupName";
            return ExcecuteDataSet(strQuery, "GetDataAppNameDesc");
        }

        /// <summary>
        /// Method to Get User and User Group List
        /// </summary>
        public DataSet GetUserNameGroupList()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // Two LEFT JOINs: users to links by UserID, then links to groups by GroupId. A
                // user without links gives one row with a null GroupName. A link whose GroupId has
                // no group row also shows a null GroupName.
                strQuery = "SELECT tblUserDetails.UserName, tblGroups.GroupName " +
                 "FROM (tblUserDetails LEFT JOIN tblUserNameGroup ON tblUserDetails.UserID = tblUserNameGroup.UserName) " +
                 "LEFT JOIN tblGroups ON tblUserNameGroup.GroupId =  tblGroups.GroupId " +
                 "ORDER BY tblUserDetails.UserName";
            }
            else
            {
                strQuery = "SELECT tblUserDetails.UserName, tblGroups.GroupName " +
                "FROM (tblUserDetails LEFT JOIN tblUserNameGroup ON tblUserDetails.UserID = tblUserNameGroup.UserName) " +
                "LEFT JOIN tblGroups ON tblUserNameGroup.GroupId =  tblGroups.GroupId " +
                "ORDER BY tblUserDetails.UserName";
            }
            return ExcecuteDataSet(strQuery, "GetUserNameGroupList");
        }

        /// <summary>
        /// Lists users with no link, with an empty GroupName column to match the joined list's
        /// shape. The provider name read here does not change the query.
        /// </summary>
        public DataSet GetUserNameGroupListFiltered()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            // The subquery drops NULL UserName values, because NOT IN against a list that contains
            // NULL is never true and would return no users at all. Example: links holding 4 and
            // NULL; user 5 compared with NULL gives unknown and would be dropped.
            strQuery = "SELECT UserName,'' AS GroupName FROM tblUserDetails WHERE UserID NOT IN " +
                       "(SELECT UserName FROM tblUserNameGroup where UserName IS NOT NULL) ORDER BY UserName";
            return ExcecuteDataSet(strQuery, "GetUserNameGroupList");
        }

        /// <summary>
        /// Method to Insert / Update User Name
        /// </summary>
        public bool AddUpdateUserName(Database db, DbTransaction transaction, string strUserName, string strUserDescription1,
                                      string strUserDescription2, string strUserDescription3, string strUserNameHidden)
        {
            // Insert-or-rename for tblUserDetails in the caller's transaction; strUserNameHidden
            // is the name before editing. All three descriptions are written on both paths, so
            // passing empty strings clears them on an update.
            string strQuery = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                // Empty hidden name means a new user. Anything else, including a hidden name equal
                // to strUserName, goes through the count.
                if (strUserNameHidden != string.Empty)
                {
                    strQuery = "SELECT Count(UserName) FROM tblUserDetails WHERE UserName=@UserNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@UserNameHidden"; dbparameter.Value = strUserNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // No row under the old name: insert with the new name and descriptions.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblUserDetails (UserName,UserDescription1,UserDescription2,UserDescription3) " +
                                   "VALUES(@UserName,@UserDescription1,@UserDescription2,@UserDescription3)";
                    }
                    else
                    {
                        // Renaming keeps UserID, and the link table stores that ID, so the user's
                        // groups need no change.
                        strQuery = "UPDATE  tblUserDetails SET UserName=@UserName,UserDescription1=@UserDescription1," +
                                   "UserDescription2=@UserDescription2,UserDescription3=@UserDescription3 WHERE UserName=@UserNameHidden";
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserName"; dbparameter.Value = strUserName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription1"; dbparameter.Value = strUserDescription1;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription2"; dbparameter.Value = strUserDescription2;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription3"; dbparameter.Value = strUserDescription3;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserNameHidden"; dbparameter.Value = strUserNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                }
                else
                {
                    // New user, inserted without checking whether the name is already stored.
                    strQuery = "INSERT INTO tblUserDetails (UserName,UserDescription1,UserDescription2,UserDescription3) " +
                               "VALUES(@UserName,@UserDescription1,@UserDescription2,@UserDescription3)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserName"; dbparameter.Value = strUserName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription1"; dbparameter.Value = strUserDescription1;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription2"; dbparameter.Value = strUserDescription2;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserDescription3"; dbparameter.Value = strUserDescription3;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Group Name
        /// </summary>
        public bool AddUpdateUserGroupName(Database db, DbTransaction transaction, string strUserGroup, string strUserGroupDesc,
            int intMaxLic, string strUserGroupHidden)
        {
            // Insert-or-rename for tblGroups. A rename rewrites the group name only in tblWildcard
            // rows of type 'User'. tblUserNameGroup needs nothing, because it links by GroupId,
            // which the rename keeps.
            string strQuery = string.Empty;
            string strQueryUserGroupResults = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                if (strUserGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(GroupName) FROM tblGroups WHERE GroupName=@GroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@GroupNameHidden"; dbparameter.Value = strUserGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A missing old group turns the edit into an insert, so an edit never fails
                    // for want of a row to update.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblGroups (GroupName,GroupDescription,MaxLic) VALUES(@GroupName,@GroupDescription,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblGroups SET GroupName=@GroupName,GroupDescription=@GroupDescription,MaxLic=@MaxLic WHERE GroupName=@GroupNameHidden";
                        strQueryUserGroupResults = "UPDATE tblWildcard SET ItemGroup=@GroupName WHERE ItemGroup=@GroupNameHidden AND ItemType='User'";
                        strQueryUserGroupResults = SetLanguageToQuery(db, strQueryUserGroupResults);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupName"; dbparameter.Value = strUserGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupDescription"; dbparameter.Value = strUserGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = intMaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupNameHidden"; dbparameter.Value = strUserGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                    // Set only by the rename branch. Example: hidden "Staff", new "Team" moves
                    // every User wildcard from "Staff" to "Team". Called with equal names, it
                    // updates those rows to the same value.
                    if (strQueryUserGroupResults != string.Empty)
                    {
                        dbcmd = db.GetSqlStringCommand(strQueryUserGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupName"; dbparameter.Value = strUserGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupNameHidden"; dbparameter.Value = strUserGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else
                {
                    strQuery = "INSERT INTO tblGroups (GroupName,GroupDescription,MaxLic) VALUES(@GroupName,@GroupDescription,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupName"; dbparameter.Value = strUserGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupDescription"; dbparameter.Value = strUserGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = intMaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Names and GroupNames in UserNameGroup Relation Tables
        /// </summary>
        public bool AddUpdateUserNameGroupJunction(Database db, DbTransaction transaction, string strUserName, string strGroupName, string strGroupNameHidden)
        {
            // Link editor for users. Unlike the application and server versions, both group names
            // are first resolved to their GroupId, 0 meaning none. The four cases are chosen from
            // those IDs. Names are still embedded as escaped literals, while the IDs go into the
            // SQL as digits.
            string strQuery = string.Empty;
            // 0 stands for "no group" throughout. A name with no row in tblGroups also ends up as
            // 0, and so behaves exactly like "None".
            int iGroupID = 0, iHiddenGroupID = 0;
            DbCommand dbcmd;
            strUserName = EscapeSqlLiteral(strUserName);
            strGroupName = EscapeSqlLiteral(strGroupName);
            strGroupNameHidden = EscapeSqlLiteral(strGroupNameHidden);
   
            // Only the exact text "None" skips the lookup. An empty group name still runs the
            // query and normally finds no row, which also gives 0.
            if (strGroupName != "None")
            {
                // Get GroupId //
                string qry = "SELECT GroupId FROM tblGroups WHERE GroupName='" + strGroupName + "'";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(qry);
                // ExecuteScalar returns null when no group matches, and Convert.ToInt32(null) is
                // 0, so an unknown group name is handled like "None".
                iGroupID = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));
            }

            if (strGroupNameHidden != string.Empty)
            {
                // Get GroupID for hidden group       //
                string qry = "SELECT GroupId FROM tblGroups WHERE GroupName='" + strGroupNameHidden + "'";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(qry);
                // The old group is looked up only when an old name was given. The lookup runs on
                // the caller's transaction, so it finds a group inserted earlier in that
                // transaction.
                iHiddenGroupID = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));
            }

            try
            {
                strProvider = db.DbProviderFactory.ToString();

                // Case 1 needs two different known groups. When both IDs are equal and non-zero,
                // no branch matches and the method returns true without writing. Example: old 3,
                // new 3 changes nothing.
                if ((iGroupID != 0) && (iHiddenGroupID != 0) && (iGroupID != iHiddenGroupID))
                {
                    // Checks for an existing link between this user's UserID and the new GroupId.
                    // iGroupID is concatenated as digits, so it needs no quotes.
                    strQuery = "SELECT Count(UserName) FROM tblUserNameGroup WHERE UserName = " +
                        "(SELECT TOP 1 UserId FROM tblUserDetails where UserName = '" + strUserName + "' ) " +
                        "AND GroupId=" + iGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // Already linked to the new group, or a DBNull result: return without writing.
                    if (objOut.Equals(DBNull.Value) || !objOut.Equals(0))
                    {
                        return true;//exit if UserName and GroupId is reused 
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            // The OLE DB form joins links to users on UserID, writes the same
                            // UserId back, and changes GroupId from the old ID to the new one,
                            // touching only the link in the old group.
                            strQuery = "UPDATE tblUserNameGroup as ung Inner join tblUserDetails as ud on ud.UserID =ung.UserName  " +
                                   "set ung.UserName= ud.UserId ,GroupId=" + iGroupID + " where GroupId= " + iHiddenGroupID + " and ud.UserName= '" + strUserName + "'";
                        }
                        else
                        {
                            // The SQL Server form resolves UserId by name with TOP 1 in both the
                            // SET and the WHERE clause. Only the link in the old group is moved.
                            strQuery = "UPDATE  tblUserNameGroup SET UserName=(SELECT TOP 1 UserId FROM tblUserDetails where UserName ='" + strUserName + "' ), " +
                                  "GroupId=" + iGroupID + " WHERE UserName= (SELECT TOP 1 UserId FROM tblUserDetails where UserName ='" + strUserName + "' ) " +
                                  "AND GroupId=" + iHiddenGroupID;
                        }
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbcmd = db.GetSqlStringCommand(strQuery);
                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else if ((iGroupID == 0) && (iHiddenGroupID != 0))
                {
                    // Case 2: the new group is "None" or unknown while the old one is known, so
                    // the old link is deleted. Example: old GroupId 5 and new "None" deletes the
                    // user's link holding 5.
                    strQuery = "DELETE FROM tblUserNameGroup WHERE UserName=(SELECT TOP 1 UserId FROM tblUserDetails where UserName ='" + strUserName + "' )AND GroupId=" + iHiddenGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((iGroupID != 0) && (iHiddenGroupID == 0))
                {
                    // Case 3: adding a first group. The count keeps a second identical link from
                    // being inserted.
                    strQuery = "SELECT Count(UserName) FROM tblUserNameGroup WHERE UserName=(SELECT TOP 1 UserId FROM tblUserDetails where UserName = '" + strUserName + "') AND GroupId= " + iGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        // Inserts the UserId read from tblUserDetails. An unknown user name
                        // selects no row and inserts nothing.
                        strQuery = "INSERT INTO tblUserNameGroup ([UserName], [GroupId]) " +
                        " SELECT TOP 1 UserId," + iGroupID + " FROM tblUserDetails  where UserName ='" + strUserName + "'";
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            strQuery = "UPDATE tblUserNameGroup as ung Inner join tblUserDetails as ud on ud.UserID =ung.UserName  " +
                                 "set ung.UserName= ud.UserId ,GroupId=" + iGroupID + " where GroupId= " + iHiddenGroupID + " and ud.UserName= '" + strUserName + "'";
                        }
                        else
                        {
                            strQuery = "UPDATE  tblUserNameGroup SET UserName=(SELECT TOP 1 UserId FROM tblUserDetails where UserName ='" + strUserName + "' ), " +
                                   "GroupId=" + iGroupID + " WHERE UserName= (SELECT TOP 1 UserId FROM tblUserDetails where UserName ='" + strUserName + "' ) " +
                                   "AND GroupId=" + iHiddenGroupID;
                        }
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((iGroupID == 0) && (iHiddenGroupID == 0))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            // Every path that finishes without throwing returns true, including those that changed
            // nothing.
            return true;

        }

        /// <summary>
        /// Method to Delete User Name from UserName  and Junction Table
        /// </summary>
        public bool DeleteUserName(Database db, DbTransaction transaction, string strUserName)
        {
            // Same two-step delete as for applications and servers: the user's links by UserID,
            // then the tblUserDetails row, both on the caller's transaction.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            

            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                strQuery = "DELETE tblUserNameGroup.* FROM tblUserDetails INNER JOIN tblUserNameGroup " +
                    "ON tblUserDetails.UserID = tblUserNameGroup.UserName Where tblUserDetails.UserName = @UserName";
            }
            else
            {
                // @UserID stays NULL for an unknown name, so the link delete matches nothing, and
                // the method still returns true.
                strQuery = "DECLARE @UserID INT ";
                strQuery = strQuery + " SELECT @UserID=UserID FROM tblUserDetails Where UserName = @UserName ";
                strQuery = strQuery + "DELETE FROM tblUserNameGroup Where UserName = @UserID";
            }
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserName"; dbparameter.Value = strUserName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                strQuery = "DELETE FROM tblUserDetails WHERE UserName=@UserName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserName"; dbparameter.Value = strUserName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Group Name and in Junction Table
        /// </summary>
        public bool DeleteUserGroupName(Database db, DbTransaction transaction, string strUserGroupName)
        {
            // Resolves the group's GroupId first, because links store that ID. Then it deletes
            // those links and finally the group row by name.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
          

            // This lookup embeds the escaped name as a literal. The two deletes below use
            // parameters instead.
            strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName='" + EscapeSqlLiteral(strUserGroupName) + "'";
            strQuery = SetLanguageToQuery(db, strQuery);
            string strQueryStatment = "DELETE FROM tblUserNameGroup WHERE GroupId=@GroupId";
            strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                // No matching group gives null and so 0. The link delete then runs with GroupId 0,
                // and the group delete finds no row.
                int iResult = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));

                dbcmd = db.GetSqlStringCommand(strQueryStatment);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupId"; dbparameter.Value = iResult;
                dbcmd.Parameters.Add(dbparameter);

                // Example: group "Staff" with GroupId 4 removes every link holding 4 before the
                // Staff row itself is deleted.
                db.ExecuteNonQuery(dbcmd, transaction);

                strQueryStatment = "DELETE FROM tblGroups WHERE GroupName=@GroupName";
                strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
                dbcmd = db.GetSqlStringCommand(strQueryStatment);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupName"; dbparameter.Value = strUserGroupName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete UserName and GroupName in Junction Table
        /// </summary>
        public bool DeleteUserNameGroupList(Database db, DbTransaction transaction, string strUserName, string strUserGroup)
        {            
            // Deletes one user-to-group link. The user name becomes its UserID through dstblUser,
            // and the group name becomes its GroupId through a query, since the link table stores
            // both as IDs.
            string strUserID = string.Empty;
            foreach (var row in dstblUser.Tables[0].AsEnumerable().Where(p => p.Field<string>("UserName") == strUserName).
                          Select(p => new { UserID = p.Field<int>("UserID") }))
            {
                strUserID = row.UserID.ToString();
                // The first cached match wins. A name missing from the cache leaves strUserName as
                // the name itself.
                break;
            }
            if (!string.IsNullOrEmpty(strUserID))
            {
                strUserName = strUserID;
            }
            
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            
            strQuery = "SELECT GroupId FROM tblGroups WHERE GroupName='" + EscapeSqlLiteral(strUserGroup) + "'";
            strQuery = SetLanguageToQuery(db, strQuery);
            string strQueryStatment = "DELETE FROM tblUserNameGroup WHERE UserName=@UserName AND GroupId=@GroupId";
            strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
            
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                // An unknown group yields 0 here, so the DELETE below then matches only links
                // holding GroupId 0.
                int iResult = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));

                dbcmd = db.GetSqlStringCommand(strQueryStatment);
                DbParameter dbparameter = dbcmd.CreateParameter();
                // Example: "user1" cached with UserID 12 is bound here as "12".
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@UserName"; dbparameter.Value = strUserName;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupId"; dbparameter.Value = iResult;
                dbcmd.Parameters.Add(dbparameter);
                
                
                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;           
        }

        #endregion

        #region Host

        /// <summary>
        /// Last GetHostList result, shared by all instances and read by DeleteHostNameGroupList to
        /// find a HostID. GetHostList must run before that delete.
        /// </summary>
        public static DataSet dstblHost = new DataSet();
        

        /// <summary>
        /// Method to Get Host List
        /// </summary>
        public DataSet GetHostList()
        {
   
            string strQuery = string.Empty;
            // Hosts carry two descriptions and two address columns. HostID is loaded so the cache
            // can supply the ID stored in tblUserNameHostGroup.
            strQuery = "SELECT HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6,HostID FROM tblHostDetails ORDER BY HostName";
            dstblHost = ExcecuteDataSet(strQuery, "GetHostList");
            return dstblHost;
        }

        /// <summary>
        /// Method to Get Host Group List
        /// </summary>
        public DataSet GetHostGroupList()
        {
            string strQuery = string.Empty;
            // Host groups have a numeric HostGroupId, which tblUserNameHostGroup stores instead of
            // the name.
            strQuery = "SELECT HostGroupName,HostGroupDescription,MaxLic FROM tblHostGroups ORDER BY HostGroupName";
            return ExcecuteDataSet(strQuery, "GetHostGroupList");
        }

        /// <summary>
        /// Method to Get Host and Host Group List
        /// </summary>
        public DataSet GetUserNameHostGroupList()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // A link row joins a host when it holds the HostID, or when its value as text
                // (cStr here) equals either address. Each link row meeting any condition joins
                // once. A host without a match appears once with a null HostGroupName. Sorting by
                // both addresses after the name keeps same-named hosts together in a fixed order.
                strQuery = "SELECT tblHostDetails.HostName, tblHostGroups.HostGroupName  " +
                 "FROM (tblHostDetails LEFT JOIN tblUserNameHostGroup ON tblHostDetails.HostID = tblUserNameHostGroup.HostName " +
                 "OR tblHostDetails.HostIPv4=cStr(tblUserNameHostGroup.HostName) OR tblHostDetails.HostIPv6=cStr(tblUserNameHostGroup.HostName)) " +
                 "LEFT JOIN tblHostGroups ON tblHostGroups.HostGroupId=tblUserNameHostGroup.HostGroupId " +
                 "ORDER BY tblHostDetails.HostName,tblHostDetails.HostIPv4,tblHostDetails.HostIPv6";
            }
            else
            {
                // convert(nvarchar, ...) plays the role of cStr for SQL Server, so the integer
                // link value can be compared with the address text.
                strQuery = "SELECT tblHostDetails.HostName, tblHostGroups.HostGroupName  " +
                "FROM (tblHostDetails LEFT JOIN tblUserNameHostGroup ON tblHostDetails.HostID = tblUserNameHostGroup.HostName " +
                "OR tblHostDetails.HostIPv4=convert(nvarchar,tblUserNameHostGroup.HostName) OR tblHostDetails.HostIPv6=convert(nvarchar,tblUserNameHostGroup.HostName)) " +
                 "LEFT JOIN tblHostGroups ON tblHostGroups.HostGroupId=tblUserNameHostGroup.HostGroupId " +
                 "ORDER BY tblHostDetails.HostName,tblHostDetails.HostIPv4,tblHostDetails.HostIPv6";
            }
            return ExcecuteDataSet(strQuery, "GetUserNameHostGroupList");
        }

        /// <summary>
        /// Lists hosts that are linked neither by HostID nor by either address, each with an empty
        /// HostGroupName to match the joined list.
        /// </summary>
        public DataSet GetUserNameHostGroupListFiltered()
        {
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // The OR ... IS NULL parts keep hosts whose address is NULL. NULL NOT IN (...)
                // evaluates to unknown and would drop them even when they have no link.
                strQuery = "SELECT HostName,'' AS HostGroupName FROM tblHostDetails WHERE HostID NOT IN (SELECT HostName FROM tblUserNameHostGroup) " +
                 "AND (HostIPv4 NOT IN (SELECT cStr(HostName) FROM tblUserNameHostGroup) OR HostIPv4 IS NULL) " +               
                 "AND (HostIPv6 NOT IN (SELECT cStr(HostName) FROM tblUserNameHostGroup) OR HostIPv6 IS NULL) ORDER BY HostName";
            }
            else
            {
                // Same filter for SQL Server. The integer link column is converted to text before
                // it is compared with the addresses.
                strQuery = "SELECT HostName,'' AS HostGroupName FROM tblHostDetails WHERE HostID NOT IN (SELECT HostName FROM tblUserNameHostGroup) " +
                 "AND (HostIPv4 NOT IN (SELECT convert(nvarchar,HostName) FROM tblUserNameHostGroup) OR HostIPv4 IS NULL) " +                
                 "AND (HostIPv6 NOT IN (SELECT convert(nvarchar,HostName) FROM tblUserNameHostGroup) OR HostIPv6 IS NULL) ORDER BY HostName";
            }
            return ExcecuteDataSet(strQuery, "GetUserNameHostGroupList");
        }

        /// <summary>
        /// Method to Insert / Update Host Name
        /// </summary>
        public bool AddUpdateHostName(Database db, DbTransaction transaction, string strHostName, string strHostDescription1,
                                      string strHostDescription2, string HostIPv4, string HostIPv6, string strHostNameHidden,string HostIPv4Hidden,string HostIPv6Hidden)
        {
            // Insert-or-update for tblHostDetails, where a host is identified by its name and both
            // addresses together. The three hidden arguments carry those values before editing,
            // and an empty hidden name means a new host.
            string strQuery = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                if (strHostNameHidden != string.Empty)
                {
                    // A stored address matches when it equals the hidden value or is NULL.
                    // Example: a row ("web", NULL, NULL) is found for hidden name "web" whatever
                    // hidden addresses are passed.
                    strQuery = "SELECT Count(HostName) FROM tblHostDetails WHERE HostName=@HostNameHidden AND (HostIPv4=@HostIPv4Hidden OR HostIPv4 IS NULL) AND (HostIPv6=@HostIPv6Hidden OR HostIPv6 IS NULL)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@HostNameHidden"; dbparameter.Value = strHostNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@HostIPv4Hidden"; dbparameter.Value = HostIPv4Hidden;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@HostIPv6Hidden"; dbparameter.Value = HostIPv6Hidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // No match: the host is inserted with the new values, even though hidden
                    // values were given.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblHostDetails (HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6) VALUES(@HostName,@HostDescription1,@HostDescription2,@HostIPv4,@HostIPv6)";
                    }
                    else
                    {
                        // Uses the same three-part condition as the count, so the UPDATE changes
                        // exactly the rows that were counted, which can be more than one.
                        strQuery = "UPDATE  tblHostDetails SET HostName=@HostName,HostDescription1=@HostDescription1,HostDescription2=@HostDescription2,HostIPv4=@HostIPv4,HostIPv6=@HostIPv6 WHERE HostName=@HostNameHidden AND (HostIPv4=@HostIPv4Hidden OR HostIPv4 IS NULL) AND (HostIPv6=@HostIPv6Hidden OR HostIPv6 IS NULL)";
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostDescription1"; dbparameter.Value = strHostDescription1;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostDescription2"; dbparameter.Value = strHostDescription2;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv4"; dbparameter.Value = HostIPv4;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv6"; dbparameter.Value = HostIPv6;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostNameHidden"; dbparameter.Value = strHostNameHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv4Hidden"; dbparameter.Value = HostIPv4Hidden;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv6Hidden"; dbparameter.Value = HostIPv6Hidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                }
                else
                {
                    // New host, inserted without a duplicate check. Empty address strings are
                    // bound as they are.
                    strQuery = "INSERT INTO tblHostDetails (HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6) VALUES(@HostName,@HostDescription1,@HostDescription2,@HostIPv4,@HostIPv6)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostDescription1"; dbparameter.Value = strHostDescription1;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostDescription2"; dbparameter.Value = strHostDescription2;
                    dbcmd.Parameters.Add(dbparameter);


                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv4"; dbparameter.Value = HostIPv4;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostIPv6"; dbparameter.Value = HostIPv6;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Host Group
        /// </summary>
        public bool AddUpdateUserHostGroupName(Database db, DbTransaction transaction, string strUserHostGroup, string strUserHostGroupDesc,
            int intMaxLic, string strUserHostGroupHidden)
        {
            // Insert-or-rename for tblHostGroups. A rename also rewrites the group name in
            // tblWildcard rows of the three host item types. tblUserNameHostGroup links by
            // HostGroupId, which a rename keeps, so it is not touched.
            string strQuery = string.Empty;
            string strQueryUserHostGroupResults = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                if (strUserHostGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(HostGroupName) FROM tblHostGroups WHERE HostGroupName=@HostGroupNameHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);
                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@HostGroupNameHidden"; dbparameter.Value = strUserHostGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblHostGroups (HostGroupName,HostGroupDescription,MaxLic) VALUES(@HostGroupName,@HostGroupDescription,@MaxLic)";
                    }
                    else
                    {
                        strQuery = "UPDATE  tblHostGroups SET HostGroupName=@HostGroupName,HostGroupDescription=@HostGroupDescription" +
                                                            ",MaxLic=@MaxLic WHERE HostGroupName=@HostGroupNameHidden";
                        // Host groups are referenced by wildcard rows of type Host, HostIPv4 and
                        // HostIPv6. GetWildcardList's "Host" filter returns these rows by
                        // excluding the other three types.
                        strQueryUserHostGroupResults = "UPDATE tblWildcard SET ItemGroup=@HostGroupName WHERE ItemGroup=@HostGroupNameHidden AND (ItemType='Host' OR ItemType='HostIPv4' OR ItemType='HostIPv6')";
                        strQueryUserHostGroupResults = SetLanguageToQuery(db, strQueryUserHostGroupResults);
                    }

                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupName"; dbparameter.Value = strUserHostGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupDescription"; dbparameter.Value = strUserHostGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = intMaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupNameHidden"; dbparameter.Value = strUserHostGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);

                    // Only the rename branch sets this text, so inserting a group leaves the
                    // wildcard table alone.
                    if (strQueryUserHostGroupResults != string.Empty)
                    {
                        dbcmd = db.GetSqlStringCommand(strQueryUserHostGroupResults);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupName"; dbparameter.Value = strUserHostGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupNameHidden"; dbparameter.Value = strUserHostGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else
                {
                    strQuery = "INSERT INTO tblHostGroups (HostGroupName,HostGroupDescription,MaxLic) VALUES(@HostGroupName,@HostGroupDescription,@MaxLic)";
                    strQuery = SetLanguageToQuery(db, strQuery);
                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupName"; dbparameter.Value = strUserHostGroup;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupDescription"; dbparameter.Value = strUserHostGroupDesc;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.Int32; dbparameter.ParameterName = "@MaxLic"; dbparameter.Value = intMaxLic;
                    dbcmd.Parameters.Add(dbparameter);

                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Insert / Update Names and HostGroupNames in UserNameHostGroup Relation Tables
        /// </summary>
        public bool AddUpdateUserNameHostGroupJunction(Database db, DbTransaction transaction, string strHostName, string strHostGroupName, string strHostGroupNameHidden)
        {
            // Host link editor built like the user version. Both group names are turned into
            // HostGroupId values, 0 meaning none or unknown, and the IDs pick between moving,
            // deleting or adding one link for the host.
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            int iGroupID = 0, iHiddenGroupID = 0;
            DbCommand dbcmd;
            strHostName = EscapeSqlLiteral(strHostName);
            strHostGroupName = EscapeSqlLiteral(strHostGroupName);
            strHostGroupNameHidden = EscapeSqlLiteral(strHostGroupNameHidden);
            
            if (strHostGroupName != "None")
            {              
                // "None" skips this lookup. Any other text, even empty, is looked up, and an
                // unmatched name gives 0 through Convert.ToInt32(null).
                string qry = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName='" + strHostGroupName + "'";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(qry);
                iGroupID = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));
            }

            if (strHostGroupNameHidden != string.Empty)
            {
                
                // The old group's ID is read only when an old name was given; otherwise
                // iHiddenGroupID stays 0.
                string qry = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName='" + strHostGroupNameHidden + "'";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(qry);
                iHiddenGroupID = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));
            }

            try
            {
                // Two different known groups: move the link. Equal non-zero IDs match none of the
                // branches, so choosing the same group again returns true unchanged.
                if ((iGroupID != 0) && (iHiddenGroupID != 0) && (iGroupID != iHiddenGroupID))
                {
                    // Resolves the host name to HostID with TOP 1, so when several hosts share a
                    // name only one ID is used.
                    strQuery = "SELECT Count(HostName) FROM tblUserNameHostGroup WHERE HostName = " +
                                   " (select top 1 HostID from tblHostDetails where HostName ='" + strHostName + "' ) " +
                                   "AND HostGroupId=" + iGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // A DBNull result or a non-zero count means this host already has the new
                    // group, so nothing is written.
                    if (objOut.Equals(DBNull.Value) || !objOut.Equals(0))
                    {
                        return true;//exit if HostName and GroupId is reused 
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            // The OLE DB form joins on HostID, writes the same HostID back, and
                            // swaps the old HostGroupID for the new one.
                            strQuery = "update tblUserNameHostGroup as unhg Inner join tblHostDetails as hd on hd.HostID = unhg.HostName  set unhg.HostName = hd.HostID," +
                                "HostGroupID =" + iGroupID + " where HostGroupID = " + iHiddenGroupID + "  and hd.HostName ='" + strHostName + "'";
                        }
                        else
                        {
                            // The SQL Server form moves the link from iHiddenGroupID to iGroupID
                            // for the host's ID.
                            strQuery = " UPDATE tblUserNameHostGroup SET HostName=(SELECT TOP 1 HostID from tblHostDetails where HostName = '" + strHostName + "' ), " +
                                "HostGroupId = " + iGroupID + " where HostName= (SELECT TOP 1 HostID from tblHostDetails where HostName = '" + strHostName + "' ) " +
                                "and HostGroupId =" + iHiddenGroupID;
                        }
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbcmd = db.GetSqlStringCommand(strQuery);
                        db.ExecuteNonQuery(dbcmd, transaction);
                    }
                }
                else if ((iGroupID == 0) && (iHiddenGroupID != 0))
                {
                    // Only the link to the old group is removed. Example: old group ID 5 and new
                    // "None" deletes the host's link with HostGroupId 5.
                    strQuery = "DELETE FROM tblUserNameHostGroup WHERE HostName= " +
                        "(select top 1 HostID from tblHostDetails where HostName ='" + strHostName + "') " +
                        "AND HostGroupId=" + iHiddenGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((iGroupID != 0) && (iHiddenGroupID == 0))
                {
                    strQuery = "SELECT Count(HostName) FROM tblUserNameHostGroup WHERE HostName = " +
                                   " (select top 1 HostID from tblHostDetails where HostName ='" + strHostName + "' ) " +
                                   "AND HostGroupId=" + iGroupID;
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        // Inserts nothing when no host has the name, because the SELECT returns no
                        // row.
                        strQuery = "INSERT INTO tblUserNameHostGroup (HostName,HostGroupId)" +
                             " select top 1 HostID," + iGroupID + " from tblHostDetails where HostName ='" + strHostName + "'";
                    }
                    else
                    {
                        if (strProvider == "System.Data.OleDb.OleDbFactory")
                        {
                            strQuery = "update tblUserNameHostGroup as unhg Inner join tblHostDetails as hd on hd.HostID = unhg.HostName  set unhg.HostName = hd.HostID," +
                            "HostGroupID =" + iGroupID + " where HostGroupID = " + iHiddenGroupID + "  and hd.HostName ='" + strHostName + "'";
                        }
                        else
                        {
                            strQuery = " UPDATE tblUserNameHostGroup SET HostName=(SELECT TOP 1 HostID from tblHostDetails where HostName = '" + strHostName + "' ), " +
                                "HostGroupId = " + iGroupID + " where HostName=  (SELECT TOP 1 HostID from tblHostDetails where HostName = '" + strHostName + "' ) " +
                                "and HostGroupId =" + iHiddenGroupID;
                        }
                    }
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else if ((iGroupID == 0) && (iHiddenGroupID == 0))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Delete Host Name from HostName and Junction Table
        /// </summary>
        public bool DeleteHostName(Database db, DbTransaction transaction, string strHostName)
        {
            // Removes the host's links, then every tblHostDetails row with that name regardless of
            // addresses. Both statements run on the caller's transaction.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            strProvider = db.DbProviderFactory.ToString();
            

            if (strProvider == "System.Data.OleDb.OleDbFactory")
            {
                // The OLE DB form reaches the link rows through a join on HostID.
                strQuery = "DELETE tblUserNameHostGroup.* FROM tblHostDetails INNER JOIN tblUserNameHostGroup ON tblHostDetails.HostID = tblUserNameHostGroup.HostName " +
                    "Where tblHostDetails.HostName = @AppName";
            }
            else
            {
                // Every group link of every host row with this name; an unknown name removes nothing.
                strQuery = "DELETE FROM tblUserNameHostGroup Where HostName IN (SELECT HostID FROM tblHostDetails Where HostName = @HostName)";
            }
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                // Runs after the links are deleted, so no link is left pointing at a removed
                // HostID.
                strQuery = "DELETE  FROM tblHostDetails WHERE HostName=@HostName";
                strQuery = SetLanguageToQuery(db, strQuery);
                dbcmd = db.GetSqlStringCommand(strQuery);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;


            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Host Group and in Junction Table
        /// </summary>
        public bool DeleteHostGroupName(Database db, DbTransaction transaction, string strHostGroupName)
        {
            // Resolves HostGroupId first because links store it, deletes those links, then deletes
            // the group row by name. An unknown group yields 0, and its name matches no group row.
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
           

            strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName='" + EscapeSqlLiteral(strHostGroupName) + "'";
            strQuery = SetLanguageToQuery(db, strQuery);
            string strQueryStatment = "DELETE FROM tblUserNameHostGroup WHERE HostGroupId=@GroupId";
            strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                // Example: "Lab" with HostGroupId 8 removes every link holding 8 before the Lab
                // row is deleted.
                int iResult = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));

                dbcmd = db.GetSqlStringCommand(strQueryStatment);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupId"; dbparameter.Value = iResult;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                strQueryStatment = "DELETE FROM tblHostGroups WHERE HostGroupName=@HostGroupName";
                strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
                dbcmd = db.GetSqlStringCommand(strQueryStatment);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostGroupName"; dbparameter.Value = strHostGroupName;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;

            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Delete Host and Host Group in Junction Table
        /// </summary>
        public bool DeleteHostNameGroupList(Database db, DbTransaction transaction, string strHostName, string strHostGroup)
        {
            // Deletes one host-to-group link. The host name becomes its HostID via dstblHost
            // (first cached match, otherwise the name as given), and the group name becomes its
            // HostGroupId via a query.
            string strHostID = string.Empty;
            foreach (var row in dstblHost.Tables[0].AsEnumerable().Where(p => p.Field<string>("HostName") == strHostName).
                          Select(p => new { HostID = p.Field<int>("HostID") }))
            {
                strHostID = row.HostID.ToString();
                break;
            }
            if (!string.IsNullOrEmpty(strHostID))
            {
                strHostName = strHostID;
            }
            
            bool bOut = false;
            DbCommand dbcmd;
            string strQuery = string.Empty;
            strQuery = "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName='" + EscapeSqlLiteral(strHostGroup) + "'";
            strQuery = SetLanguageToQuery(db, strQuery);
            string strQueryStatment = "DELETE FROM tblUserNameHostGroup WHERE HostName=@HostName AND HostGroupId=@GroupId";
            strQueryStatment = SetLanguageToQuery(db, strQueryStatment);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);
                // An unknown group gives 0 here, so the DELETE then only matches links whose
                // HostGroupId is 0.
                int iResult = Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction));

                dbcmd = db.GetSqlStringCommand(strQueryStatment);
                DbParameter dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@GroupId"; dbparameter.Value = iResult;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        #endregion

        #region OptionFileData

        /// <summary>
        /// Method to Insert / Update OptionFile Data
        /// </summary>
        public bool AddUpdateUserOptionFileData(Database db, DbTransaction transaction, string strUserName, string strUserGroup)
        {
            // Records a user-group pair in three steps on one transaction: user row, group row,
            // link. Each step passes the name as its own hidden value, so an existing user or
            // group is updated in place. The user's descriptions become empty; the group's
            // description becomes empty and its MaxLic 0.
            bool bOut = false;
            try
            {
                // The returned flag is overwritten by each step. Since every step returns true or
                // throws, the method returns true whenever it finishes.
                bOut = AddUpdateUserName(db, transaction, strUserName, string.Empty, string.Empty, string.Empty, strUserName);
                bOut = AddUpdateUserGroupName(db, transaction, strUserGroup, string.Empty, 0, strUserGroup);
                // An empty hidden group takes the add path, so the link is inserted only if it
                // does not exist yet. A group of "None" resolves to 0 on both sides, and nothing
                // is written.
                bOut = AddUpdateUserNameGroupJunction(db, transaction, strUserName, strUserGroup, string.Empty);
            }
            catch (Exception)
            {
                throw;
            }
            return bOut;
        }

        /// <summary>
        /// Method to Insert / Update OptionFile Data
        /// </summary>
        public bool AddUpdateHostOptionFileData(Database db, DbTransaction transaction, string strHostName, string strHostGroup)
        {
            // Records a host-group pair: the host row only if no row has the name yet, then the
            // group row, then the link, all on the caller's transaction.
            bool bOut = false;
            try
            {
                // A stored host row with addresses would not match the empty hidden IPv4 and IPv6
                // values, and a second row of its name breaks the HostName key: so only a host not
                // stored yet is added, and a stored one is kept as it is.
                DbCommand dbcmd = db.GetSqlStringCommand(SetLanguageToQuery(db, "SELECT Count(HostName) FROM tblHostDetails WHERE HostName=@HostName"));
                DbParameter dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                dbparameter.ParameterName = "@HostName"; dbparameter.Value = strHostName;
                dbcmd.Parameters.Add(dbparameter);
                // Convert.ToInt32 turns the count into an int, so the comparison works for
                // whichever numeric type the provider returns for Count.
                if (Convert.ToInt32(db.ExecuteScalar(dbcmd, transaction)) == 0)
                    bOut = AddUpdateHostName(db, transaction, strHostName, string.Empty, string.Empty,string.Empty,string.Empty, strHostName,string.Empty,string.Empty);
                // Passing the group name as its own hidden value updates an existing group in
                // place, setting its description empty and MaxLic to 0, or inserts the group if it
                // is missing.
                bOut = AddUpdateUserHostGroupName(db, transaction, strHostGroup, string.Empty, 0, strHostGroup);
                // An empty hidden group selects the add path: the link is inserted unless the host
                // already has it.
                bOut = AddUpdateUserNameHostGroupJunction(db, transaction, strHostName, strHostGroup, string.Empty);
            }
            catch (Exception)
            {
                throw;
            }
            return bOut;
        }

        #endregion

        #region Wildcard Table

        /// <summary>
        /// Method to Get Wildcard List
        /// </summary>
        public DataSet GetWildcardList(string strItemType)
        {
            // Returns the wildcard rows for one item type, except that "Host" stands for every
            // type not used by the other three areas. A null item type throws at the Equals call.
            try
            {
                string strQuery = string.Empty;
                if(strItemType.Equals("Host"))
                {
                    // Returns every row except Feature, Server and User rows, which includes the
                    // three host types that the host group rename updates.
                    strQuery = "SELECT ItemType,Wildcard,ItemGroup FROM tblWildcard WHERE ItemType NOT IN('Feature','Server','User') ORDER BY ItemType";
                }
                else
                {
                    // Other types are matched exactly. The type is escaped and placed in a quoted
                    // literal.
                    strQuery = "SELECT ItemType,Wildcard,ItemGroup FROM tblWildcard WHERE ItemType='" + EscapeSqlLiteral(strItemType) + "' ORDER BY ItemType";
                }
                
                // Ordering by ItemType matters only for "Host", where several types are mixed in
                // one result.
                return ExcecuteDataSet(strQuery, "GetWildcardList");
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Method to Insert / Update Wildcard List
        /// </summary>
        public bool AddWildcardFeatureList(Database db, DbTransaction transaction, string strItemType, string strWildcard, string strItemGroup, string strItemGroupHidden,
                                           string strWildcardHidden, string strItemTypeHidden)
        {
            // Inserts or edits one tblWildcard row, identified by ItemType, Wildcard and ItemGroup
            // together. The three hidden arguments give that triple before editing, and an empty
            // hidden group means a new row.
            string strQuery = string.Empty;
            try
            {
                DbCommand dbcmd;
                DbParameter dbparameter;
                // The decision rests on strItemGroupHidden alone. An empty hidden group inserts,
                // even if a hidden wildcard was given.
                if (strItemGroupHidden != string.Empty)
                {
                    strQuery = "SELECT Count(ItemType) FROM tblWildcard WHERE ItemType=@ItemTypeHidden AND Wildcard=@WildcardHidden AND ItemGroup=@ItemGroupHidden";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@ItemTypeHidden";
                    // An empty hidden type falls back to the new type, so an edit that keeps the
                    // type still finds its row. Example: type "Feature", hidden type "", wildcard
                    // "ed*" edited to "edit*"; the count looks for ("Feature", "ed*", old group).
                    if (strItemTypeHidden.Equals(string.Empty))
                    {
                        dbparameter.Value = strItemType;
                    }
                    else
                    {
                        dbparameter.Value = strItemTypeHidden;
                    }                    
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@WildcardHidden"; dbparameter.Value = strWildcardHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter(); dbparameter.DbType = DbType.String;
                    dbparameter.ParameterName = "@ItemGroupHidden"; dbparameter.Value = strItemGroupHidden;
                    dbcmd.Parameters.Add(dbparameter);

                    object objOut = db.ExecuteScalar(dbcmd, transaction);
                    // No row with the old triple: the new triple is inserted instead of updating.
                    if (objOut.Equals(DBNull.Value) || objOut.Equals(0))
                    {
                        strQuery = "INSERT INTO tblWildcard (ItemType,Wildcard,ItemGroup) VALUES(@ItemType,@Wildcard,@ItemGroup)";
                        strQuery = SetLanguageToQuery(db, strQuery);

                        dbcmd = db.GetSqlStringCommand(strQuery);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemType"; dbparameter.Value = strItemType;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Wildcard"; dbparameter.Value = strWildcard;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemGroup"; dbparameter.Value = strItemGroup;
                        dbcmd.Parameters.Add(dbparameter);
                    }
                    else
                    {
                        // Rewrites every row that matches the old triple, changing all three
                        // columns at once.
                        strQuery = "UPDATE tblWildcard SET ItemType=@ItemType,Wildcard=@Wildcard,ItemGroup=@ItemGroup WHERE ItemType=@ItemTypeHidden AND Wildcard=@WildcardHidden AND ItemGroup=@ItemGroupHidden";
                        strQuery = SetLanguageToQuery(db, strQuery);
                        dbcmd = db.GetSqlStringCommand(strQuery);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemType"; dbparameter.Value = strItemType;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Wildcard"; dbparameter.Value = strWildcard;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemGroup"; dbparameter.Value = strItemGroup;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemTypeHidden";
                        // Same fallback as the count, so the UPDATE matches the rows that were
                        // counted.
                        if (strItemTypeHidden.Equals(string.Empty))
                        {
                            dbparameter.Value = strItemType;
                        }
                        else
                        {
                            dbparameter.Value = strItemTypeHidden;
                        } 
                        
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@WildcardHidden"; dbparameter.Value = strWildcardHidden;
                        dbcmd.Parameters.Add(dbparameter);

                        dbparameter = dbcmd.CreateParameter();
                        dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemGroupHidden"; dbparameter.Value = strItemGroupHidden;
                        dbcmd.Parameters.Add(dbparameter);
                    }
                    // Runs whichever command the branch built, inside the caller's transaction.
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
                else
                {
                    // New row, inserted without a duplicate check.
                    strQuery = "INSERT INTO tblWildcard (ItemType,Wildcard,ItemGroup) VALUES(@ItemType,@Wildcard,@ItemGroup)";
                    strQuery = SetLanguageToQuery(db, strQuery);

                    dbcmd = db.GetSqlStringCommand(strQuery);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemType"; dbparameter.Value = strItemType;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Wildcard"; dbparameter.Value = strWildcard;
                    dbcmd.Parameters.Add(dbparameter);

                    dbparameter = dbcmd.CreateParameter();
                    dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemGroup"; dbparameter.Value = strItemGroup;
                    dbcmd.Parameters.Add(dbparameter);
                    db.ExecuteNonQuery(dbcmd, transaction);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Method to Delete Feature List
        /// </summary>
        public bool DeleteWildcardFeatureList(Database db, DbTransaction transaction, string strItemType, string strWildcard, string strItemGroup)
        {
            // Deletes the wildcard rows that match all three values exactly. If none match,
            // nothing is removed and true is still returned.
            bool bOut = false;
            DbCommand dbcmd;
            DbParameter dbparameter;
            // The prefix is added before the try, so a provider lookup failure here is not passed
            // through the catch below.
            string strQuery = "DELETE FROM tblWildcard WHERE ItemType=@ItemType AND Wildcard=@Wildcard AND ItemGroup=@ItemGroup";
            strQuery = SetLanguageToQuery(db, strQuery);
            try
            {
                dbcmd = db.GetSqlStringCommand(strQuery);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemType"; dbparameter.Value = strItemType;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@Wildcard"; dbparameter.Value = strWildcard;
                dbcmd.Parameters.Add(dbparameter);

                dbparameter = dbcmd.CreateParameter();
                dbparameter.DbType = DbType.String; dbparameter.ParameterName = "@ItemGroup"; dbparameter.Value = strItemGroup;
                dbcmd.Parameters.Add(dbparameter);

                db.ExecuteNonQuery(dbcmd, transaction);

                bOut = true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return bOut;
        }

        #endregion

        #region Common Functinality

        /// <summary>
        /// Runs one read query for the Get methods. It creates a new Database from the default
        /// settings instead of using the field, passes no transaction, and adds the same language
        /// prefix as SetLanguageToQuery for providers other than OLE DB.
        /// </summary>
        private DataSet ExcecuteDataSet(string strQuery, string strMethodName)
        {
            DataSet ds = null;
            DbCommand dbcmd;
            // This local Database hides the field, so reads never take part in a transaction a
            // caller has open on its own Database.
            Database db = DatabaseFactory.CreateDatabase();
            string strSetLanguage = string.Empty;
            try
            {
                if (db.DbProviderFactory.ToString().Equals("System.Data.OleDb.OleDbFactory"))
                {
                    strSetLanguage = string.Empty;
                }
                else
                {
                    // SET LANGUAGE us_english fixes the session language, which among other things
                    // sets how SQL Server reads date strings and names months. Results then do not
                    // depend on the login's default language.
                    strSetLanguage = "SET LANGUAGE us_english; ";
                }
                strQuery = strSetLanguage + strQuery;
                dbcmd = db.GetSqlStringCommand(strQuery);
                // A CommandTimeout of 0 makes the command wait without limit instead of stopping
                // at ADO.NET's default timeout.
                dbcmd.CommandTimeout = 0;
                // ExecuteDataSet fills one table per result set. The SET statement returns none,
                // so the query's rows land in Tables[0], where the caches and their callers read
                // them.
                ds = db.ExecuteDataSet(dbcmd);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return ds;
        }

        /// <summary>
        /// Method to Set Language to Query
        /// </summary> 
        private string SetLanguageToQuery(Database DB, string strQuery)
        {
            // Prefixes "SET LANGUAGE us_english; " for every provider except OLE DB, so the
            // setting and the statement run in one batch. OLE DB text is returned unchanged.
            if (!DB.DbProviderFactory.ToString().Equals("System.Data.OleDb.OleDbFactory"))
            {
                strQuery = "SET LANGUAGE us_english; " + strQuery;
            }
            return strQuery;
        }

        /// <summary>
        /// Method to double single quotes in a value placed inside a quoted SQL literal
        /// </summary>
        private static string EscapeSqlLiteral(string strValue)
        {
            // Doubles every single quote so the value stays inside a '...' literal: Dev's becomes
            // Dev''s. Null is returned as null, and the method adds no quotes of its own.
            return strValue == null ? null : strValue.Replace("'", "''");
        }
        #endregion
    }
}
