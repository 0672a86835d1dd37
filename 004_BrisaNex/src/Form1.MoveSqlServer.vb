' Archives or prunes a SQL Server database of usage logs over a date range picked on the form.
' With the delete box unchecked, CreateAndCopyNewTables drops and rebuilds a target database named
' in the backup text box. It clones each source table's columns with SELECT INTO ... WHERE 1=2,
' adds keys, indexes and defaults, then copies reference tables whole and log tables only for rows
' inside the range. With the box checked, it asks for confirmation and deletes the in-range rows
' from the source log tables instead, so archiving and then pruning one period takes two runs with
' the same dates. Every statement goes through one shared command on one connection, each in its
' own Try, so a failing step is reported and the rest still run.
Imports System.Security
Imports Microsoft
Imports ADODB
Imports ADOX
Imports JRO
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Data.SqlClient


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the names and the two dates from the form, builds every statement as text, and runs
    ''' them in a fixed order: schema first, then indexes, then data. The order matters because each
    ''' index and insert names a table that an earlier step must have created. Unqualified table
    ''' names resolve in the connection's current database; only UserDetailedLogTemp and tblProjects
    ''' are read through the typed source name DbName. Nothing is returned, and the outcome of each
    ''' step is seen only through message boxes and ClsLogError.Save.
    ''' </summary>
    Private Sub CreateAndCopyNewTables()

        Dim conw As SqlConnection
        ' The connection from SQL_OpenDB is opened only after the names and dates are prepared,
        ' and it is closed on the cancelled-delete path and at the end.
        conw = SQL_OpenDB()

        ' One command object carries every statement, and its text is replaced before each
        ' execution, so the initial query text is never the one that runs.
        Dim SQLwC As New SqlCommand("select getdate()", conw)


        Dim NewDbName As String = String.Empty
        NewDbName = txtBackupDBName.Text.Trim
        ' The raw name feeds the @NewDbName parameter, which is compared against
        ' sys.databases.name. The bracketed form below is used where an identifier is needed,
        ' since identifiers cannot be passed as parameters.
        Dim NewDbNameValue As String = NewDbName
        ' Doubling each "]" and wrapping the whole in brackets makes the text a single quoted
        ' identifier; for example a]b becomes [a]]b].
        NewDbName = "[" & NewDbName.Replace("]", "]]") & "]"

        Dim DbName As String = String.Empty
        Dim DateStart As String = String.Empty
        Dim DateStop As String = String.Empty

        Dim d1 As Date = DateTimePicker1.Value
        Dim d2 As Date = DateTimePicker2.Value

        ' Only the date part is kept, at midnight at the start of that day, so the stop bound is the
        ' first instant of the stop day. The ISO form with "T" is read the same way whatever the
        ' session's date format or language.
        DateStart = d1.ToString("yyyy-MM-ddT00:00:00", Globalization.CultureInfo.InvariantCulture)
        DateStop = d2.ToString("yyyy-MM-ddT00:00:00", Globalization.CultureInfo.InvariantCulture)

        ' Same quoting for the source database, which is named explicitly in only two statements.
        DbName = "[" & txtDBName.Text.Trim.Replace("]", "]]") & "]"

        conw.Open()
        ' A timeout of 0 means the client waits without limit, so long copies and deletes are not
        ' cut off.
        SQLwC.CommandTimeout = 0

        ' Copy mode. Delete mode is the separate branch below, and the checkbox lets only one of
        ' the two run per call.
        If CheckBoxDelete.Checked = False Then

            Try


                ' An existing target is set to single-user WITH ROLLBACK IMMEDIATE, so other
                ' sessions on it are rolled back and cannot block the DROP. The target is rebuilt
                ' from empty on every run.
                SQLwC.CommandText = "IF EXISTS (SELECT 1 FROM sys.databases WHERE name = @NewDbName) BEGIN ALTER DATABASE " & NewDbName & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE " & NewDbName & " END"
                SQLwC.Parameters.AddWithValue("@NewDbName", NewDbNameValue)


                SQLwC.ExecuteNonQuery()


            Catch ex As Exception
                ClsLogError.Save("Unable to drop database", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            ' Clearing leaves the shared command with no parameters for all the statements that
            ' follow, none of which refer to one.
            SQLwC.Parameters.Clear()


            Try
                ' A failure here is shown but does not stop the method; every later step still
                ' runs and succeeds or fails on its own.
                SQLwC.CommandText = "CREATE DATABASE " & NewDbName & " "
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE database", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                ' SELECT INTO with the always-false WHERE 1=2 copies column names, types,
                ' nullability and the identity property but no rows, keys, indexes or defaults.
                ' That is why the steps after each clone add those separately. This clone reads
                ' the source through DbName; the later clones use unqualified names.
                SQLwC.CommandText = "select * into " & NewDbName & "..[UserDetailedLogTemp] from " & DbName & "..[UserDetailedLogTemp] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE UserDetailedLogTemp", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                ' Each index sits in its own Try, so a failed index leaves the table and the other
                ' indexes in place. These failures are shown but not logged.
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX [IDIndex] ON  " & NewDbName & "..[UserDetailedLogTemp] ([ID])"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX [IX_UserDetailedLogTemp_UserName] ON " & NewDbName & "..[UserDetailedLogTemp] ([UserName]) INCLUDE ([ServerName],[UserHost],[AppName])"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX [groupindex] ON  " & NewDbName & "..[UserDetailedLogTemp] ([DateField]) INCLUDE([ServerName], [UserName], [UserHost], [AppName], [LingerValue], [Licenses], [ProjectID])"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try



            Try
                ' The table name is unqualified, so this alters tblTempHostName in the
                ' connection's current database rather than in the new one. Any error is dropped
                ' with no log entry or message.
                SQLwC.CommandText = "ALTER TABLE tblTempHostName Drop COLUMN HostName, HostGroupName"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                ' The three-part name with an empty schema part resolves to the default schema
                ' inside the new database, while the source table is read from the current
                ' database.
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserNameHostGroup] from [tblUserNameHostGroup] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserNameHostGroup", ex.ToString)
            End Try

            Try
                ' Each (HostName, HostGroupId) pair must be unique. The later full copy of
                ' tblUserNameHostGroup is one INSERT, so a single repeated pair in the source
                ' makes the whole insert fail.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblUserNameHostGroup] ([HostName] ASC,[HostGroupId] Asc)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE UNIQUE NONCLUSTERED INDEX tblUserNameHostGroup", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserNameGroup] from [tblUserNameGroup] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserNameGroup", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblUserNameGroup] ([UserName] ASC,[GroupId] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserDetails] from [tblUserDetails] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetails", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try

                ' PRIMARY KEY needs a NOT NULL column, and the cloned column keeps the source's
                ' nullability, so UserName is set to NOT NULL nvarchar(200) before the key is
                ' added. Both statements share one Try, so a failed ALTER also skips the key.
                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblUserDetails] ALTER COLUMN UserName nvarchar(200) not NULL "
                SQLwC.ExecuteNonQuery()

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblUserDetails] ADD PRIMARY KEY (UserName)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetails keys", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserDetailedLogPrev] from [tblUserDetailedLogPrev] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetailedLogPrev", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try

                ' CheckedOutDate is made nullable in the new table so rows without a checkout time
                ' can be inserted.
                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblUserDetailedLogPrev] ALTER COLUMN CheckedOutDate datetime NULL"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetailedLogPrev Keys", ex.ToString)
            End Try


            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserDetailedLog] from [tblUserDetailedLog] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetailedLog", ex.ToString)
                MsgBox(ex.ToString())
            End Try
            ' The first of three indexes on tblUserDetailedLog, on CheckedOutDate; the next one
            ' leads with DateField, the column the range copy filters on.
            Try

                SQLwC.CommandText = "CREATE INDEX dt ON " & NewDbName & "..[tblUserDetailedLog](CheckedOutDate)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblUserDetailedLog Index", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX [IX_tblUserDetailedLog_DateField] ON " & NewDbName & "..[tblUserDetailedLog] ([DateField] ASC) INCLUDE( [CheckedOutDate]) WITH(SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF) ON[PRIMARY]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' The DateField index for the Prev table is created only after both log tables
                ' exist.
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX [IX_tblUserDetailedLogprev_Datefield] ON " & NewDbName & "..[tblUserDetailedLogprev] ([DateField] ASC) INCLUDE( [CheckedOutDate]) WITH(SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF) ON[PRIMARY]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "CREATE NONCLUSTERED INDEX _IX_tblUserDetailedLog_AppName_DateField ON " & NewDbName & "..[tblUserDetailedLog]([AppName], [DateField]) INCLUDE([LicHandle])"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' If the source has no tblUserCompleteDetailedLog, the SELECT INTO fails. The
                ' catch then creates the table from a fixed nine-column definition, so the unique
                ' index and the guarded insert below still find a table.
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblUserCompleteDetailedLog] from [tblUserCompleteDetailedLog] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception

                Try

                    SQLwC.CommandText = "CREATE TABLE " & NewDbName & "..[tblUserCompleteDetailedLog]([ServerName] [nvarchar](100) NULL,[UserName] [nvarchar](100) NULL, [UserHost] [nvarchar](100) NULL,[AppName] [nvarchar](100) NULL,[DateField] [datetime] NULL,[LingerDate] [datetime] NULL, [CheckedOutDate] [datetime] NULL,	[LicHandle] [int] NULL,	[Licenses] [int] NULL) "
                    SQLwC.ExecuteNonQuery()
                Catch ex1 As Exception
                    ClsLogError.Save("Unable to CREATE tblUserCompleteDetailedLog table", ex1.ToString)
                    MsgBox(ex.ToString())
                End Try

            End Try

            Try
                ' Unique over seven columns. A failure here is swallowed silently, so the new
                ' table can end up without this index and with no message.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblUserCompleteDetailedLog] ([DateField] ASC,[ServerName] ASC,[UserName] ASC,[UserHost] ASC,[AppName] ASC,[CheckedOutDate] ASC,[LicHandle] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblServerNames] from [tblServerNames] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerNames", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try

                ' Same NOT NULL-then-key pattern as tblUserDetails, but the key is on ServerID,
                ' while ServerName is the column made NOT NULL.
                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblServerNames] ALTER COLUMN ServerName nvarchar(200) NOT NULL"
                SQLwC.ExecuteNonQuery()

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblServerNames] ADD PRIMARY KEY (ServerID)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerNames Index", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblServerGroupsJunction] from [tblServerGroupsJunction] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerGroupsJunction", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                ' A server may belong to many groups, but each (ServerGroupName, ServerName) pair
                ' may appear only once.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblServerGroupsJunction] ([ServerGroupName] ASC, [ServerName] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerGroupsJunction Index", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblServerGroups] from [tblServerGroups] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerGroups ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblServerGroups] ALTER COLUMN ServerGroupName nvarchar(200) not NULL"
                SQLwC.ExecuteNonQuery()

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblServerGroups] ADD PRIMARY KEY (ServerGroupName)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblServerGroups Index", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                ' Same fallback as tblUserCompleteDetailedLog: a fixed definition is used when the
                ' SELECT INTO from the source fails.
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblPingedHosts] from [tblPingedHosts] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception

                Try

                    SQLwC.CommandText = "CREATE TABLE  " & NewDbName & "..[tblPingedHosts]([ServerName] [nvarchar](100) NOT NULL,[UserName] [nvarchar](100) NOT NULL,[UserHost] [nvarchar](100) NOT NULL,[AppName] [nvarchar](100) NOT NULL,[CheckedOutDate] [datetime] NULL,[LingerDate] [datetime] NULL,[LicHandle] [int] NULL,[PingDate] [datetime] NULL,[PingResult] [nvarchar](100) NULL)"
                    SQLwC.ExecuteNonQuery()

                Catch ex1 As Exception
                    ClsLogError.Save("Unable to CREATE tblPingedHosts table", ex1.ToString)
                    MsgBox(ex.ToString())
                End Try

            End Try

            Try
                ' tblHostGroups is defined here instead of being copied. HostGroupId is an
                ' identity; the insert step copies its values with IDENTITY_INSERT.
                SQLwC.CommandText = "CREATE TABLE " & NewDbName & "..[tblHostGroups]([HostGroupId] [int] IDENTITY(1,1) Primary Key NOT NULL,[HostGroupName] [nvarchar](100) NOT NULL,[HostGroupDescription] [nvarchar](255) NULL,[MaxLic] [int] NULL) "
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception

                Try
                    ' Fallback used when the identity version cannot be created: HostGroupId
                    ' becomes an nvarchar(200) key without the identity property.
                    SQLwC.CommandText = "CREATE TABLE " & NewDbName & "..[tblHostGroups]([HostGroupId] nvarchar(200) not NULL Primary Key,[HostGroupName] [nvarchar](100) NOT NULL,[HostGroupDescription] [nvarchar](255) NULL,[MaxLic] [int] NULL) "
                    SQLwC.ExecuteNonQuery()
                Catch ex1 As Exception
                    ClsLogError.Save("Unable to CREATE tblHostGroups table", ex1.ToString)
                    MsgBox(ex.ToString())
                End Try

            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblHostDetails] from [tblHostDetails] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblHostDetails ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblHostDetails] ALTER COLUMN HostName nvarchar(200) NOT NULL"
                SQLwC.ExecuteNonQuery()

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblHostDetails] ADD PRIMARY KEY (HostName)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblHostDetails Index", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                ' GroupId is an identity with no key; the insert step copies its values with
                ' IDENTITY_INSERT.
                SQLwC.CommandText = "CREATE TABLE " & NewDbName & "..[tblGroups]([GroupId] [int] IDENTITY(1,1) NOT NULL,[GroupName] [nvarchar](100) NOT NULL,[GroupDescription] [nvarchar](255) NULL,[MaxLic] [int] NULL)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblGroups ", ex.ToString)
                MsgBox(ex.ToString())
            End Try


            Try
                ' Errors from this clone and from the next few steps are shown but not passed to
                ' ClsLogError.Save.
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblDeniedUserLog] from [tblDeniedUserLog] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Unique across all seven listed columns. The range copy uses DISTINCT, so rows
                ' equal in every column collapse to one before the index checks them.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblDeniedUserLog] ( [UserName] ASC, [HostName] ASC, [AppName] ASC, [FirstDenial] ASC,  [LastDenial] ASC, [OUT] ASC, [Denials] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' Explicit definition with AppName as the primary key. The insert step copies the
                ' source's identity AppID as it is, since tblAppGroupsJunction points at it.
                SQLwC.CommandText = "CREATE TABLE " & NewDbName & "..[tblAppName]([AppName] [nvarchar](100) NOT NULL PRIMARY KEY, [Description] [nvarchar](255) NULL,[NoLog] [bit] NULL,[EmailNotificationPercentageLevel] [int] NULL, [EmailNotificationLicensesLeft] [int] NULL,[EmailNotificationLicensesMax] [int] NULL, [EmailNotificationDenials] [bit] NULL,	[MaxLic] [int] NULL,[PriceFactorPerHour] [real] NULL, [DisplayAsUser] [bit] NULL, [AppID] [int] IDENTITY(1,1) NOT NULL)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblAppName ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblAppGroupsJunction] from [tblAppGroupsJunction] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblAppGroupsJunction ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblAppGroupsJunction] ( [AppGroupName] ASC, [AppName] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblAppGroups] from [tblAppGroups] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblAppGroups ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try



                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblAppGroups] ALTER COLUMN AppGroupName nvarchar(255) not NULL"
                SQLwC.ExecuteNonQuery()

                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblAppGroups] ADD PRIMARY KEY (AppGroupName)"
                SQLwC.ExecuteNonQuery()

            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE tblAppGroups Index ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[log] from [log] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                ClsLogError.Save("Unable to CREATE log ", ex.ToString)
                MsgBox(ex.ToString())
            End Try

            Try
                ' (ServerName, DateTime, AppName) must be unique in the new log table. DISTINCT in
                ' the range copy removes only rows equal in every column, so two rows sharing
                ' these three values but differing elsewhere make the whole log insert fail.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[log] ( [ServerName] ASC, [DateTime] ASC, [AppName] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblWildcard] from [tblWildcard] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "select * into " & NewDbName & "..[tblProjects] from [tblProjects] where 1=2"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' SELECT INTO carries no defaults, so IsActive's default of 1 is added again here.
                SQLwC.CommandText = "ALTER TABLE " & NewDbName & "..[tblProjects] ADD  CONSTRAINT [DF_tblProjects_IsActive]  DEFAULT ((1)) FOR [IsActive]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' Project must be unique, so the copy of tblProjects below fails as a whole if the
                ' source repeats a project.
                SQLwC.CommandText = "CREATE UNIQUE NONCLUSTERED INDEX [unique] ON " & NewDbName & "..[tblProjects] ([Project] ASC)"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' BETWEEN includes both bounds, and both are midnights. When start and stop are
                ' the same day, DateStart equals DateStop at T00:00:00, so only rows stamped
                ' exactly at that midnight are copied and rows later that day fall outside. The
                ' literals are embedded as quoted text and converted by the server.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[log] SELECT DISTINCT * FROM [log] WHERE DateTime BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Reference tables are copied whole with no date filter; only the log tables use
                ' the range. A positional SELECT * fits because each new table was cloned from the
                ' same source table.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblAppGroups] SELECT * FROM [tblAppGroups]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblAppGroupsJunction] SELECT * FROM [tblAppGroupsJunction]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' An explicit column list is required while IDENTITY_INSERT is ON. The OFF at the
                ' end matters because SQL Server allows only one table per session to have
                ' IDENTITY_INSERT on, and later batches turn it on for other tables.
                SQLwC.CommandText = "SET IDENTITY_INSERT " & NewDbName & "..[tblAppName] ON; INSERT INTO " & NewDbName & "..[tblAppName] (AppName,[Description],NoLog,EmailNotificationPercentageLevel,EmailNotificationLicensesLeft,EmailNotificationLicensesMax,EmailNotificationDenials,MaxLic,PriceFactorPerHour,DisplayAsUser,AppID) SELECT AppName,[Description],NoLog,EmailNotificationPercentageLevel,EmailNotificationLicensesLeft,EmailNotificationLicensesMax,EmailNotificationDenials,MaxLic,PriceFactorPerHour,DisplayAsUser,AppID FROM [tblAppName]; SET IDENTITY_INSERT " & NewDbName & "..[tblAppName] OFF"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Denials are selected by LastDenial, so a row whose FirstDenial is before the
                ' range but whose LastDenial is inside it is copied.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblDeniedUserLog] SELECT DISTINCT * FROM [tblDeniedUserLog] WHERE [LastDenial] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' GroupId is copied as it is (IDENTITY_INSERT), so tblUserNameGroup still points
                ' at the same groups.
                SQLwC.CommandText = " SET IDENTITY_INSERT " & NewDbName & "..[tblGroups] ON; INSERT INTO " & NewDbName & "..[tblGroups] (GroupId,GroupName,GroupDescription,MaxLic) SELECT GroupId,GroupName,GroupDescription,MaxLic FROM [tblGroups]; SET IDENTITY_INSERT " & NewDbName & "..[tblGroups] OFF "
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Copies HostID as it stands. This requires HostID to be the identity column of
                ' the cloned tblHostDetails, because IDENTITY_INSERT ON raises an error on a table
                ' without one.
                SQLwC.CommandText = "SET IDENTITY_INSERT " & NewDbName & "..[tblHostDetails] ON; INSERT INTO " & NewDbName & "..[tblHostDetails] (HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6,HostID) SELECT HostName,HostDescription1,HostDescription2,HostIPv4,HostIPv6,HostID FROM [tblHostDetails]; SET IDENTITY_INSERT " & NewDbName & "..[tblHostDetails] OFF"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = " SET IDENTITY_INSERT " & NewDbName & "..[tblHostGroups] ON; INSERT INTO " & NewDbName & "..[tblHostGroups] (HostGroupId,HostGroupName,HostGroupDescription,MaxLic) SELECT HostGroupId,HostGroupName,HostGroupDescription,MaxLic FROM [tblHostGroups]; SET IDENTITY_INSERT " & NewDbName & "..[tblHostGroups] OFF "
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' The pings inside the range are copied; the delete mode removes the same pings.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblPingedHosts] SELECT * FROM [tblPingedHosts] WHERE [PingDate] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Only Project and IsActive are selected, read from the typed source through
                ' DbName, and they fill the new table's columns by position.
                SQLwC.CommandText = " INSERT INTO " & NewDbName & "..[tblProjects] SELECT [Project], [IsActive] FROM " & DbName & "..[tblProjects] "
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Server groups and their junction rows are copied whole, keyed by name, so the
                ' pairs match the groups inserted here.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblServerGroups] SELECT * FROM [tblServerGroups]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblServerGroupsJunction] SELECT * FROM [tblServerGroupsJunction]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' ServerID, an identity in the copy, is copied as it is (IDENTITY_INSERT), so
                ' tblServerGroupsJunction still points at the same servers.
                SQLwC.CommandText = "SET IDENTITY_INSERT " & NewDbName & "..[tblServerNames] ON; INSERT INTO " & NewDbName & "..[tblServerNames] (ServerName,[Description],MaxLic,EmailNotificationPing,ServerID) SELECT ServerName,[Description],MaxLic,EmailNotificationPing,ServerID FROM [tblServerNames]; SET IDENTITY_INSERT " & NewDbName & "..[tblServerNames] OFF"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                Dim SQLCopTable As String = String.Empty
                ' The existence check looks in the connection's current database. If the source
                ' lacks the table, the insert is skipped and the new database keeps the empty
                ' fallback table.
                SQLCopTable = "IF (EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'tblUserCompleteDetailedLog'))begin  "
                SQLCopTable = SQLCopTable & "INSERT INTO " & NewDbName & "..[tblUserCompleteDetailedLog] SELECT DISTINCT * FROM [tblUserCompleteDetailedLog] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLCopTable = SQLCopTable & "end"
                SQLwC.CommandText = SQLCopTable
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Grouping by all ten listed columns acts like DISTINCT over them. The explicit
                ' list also fixes the order in which the values fill the new table.
                SQLwC.CommandText = " INSERT INTO " & NewDbName & "..[tblUserDetailedLog] SELECT ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses,ProjectID FROM [tblUserDetailedLog] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "' GROUP BY ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses,ProjectID"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' SELECT * with GROUP BY is valid only while these twelve columns are the whole
                ' table; any other column in tblUserDetailedLogPrev makes the statement fail.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblUserDetailedLogPrev] SELECT * FROM [tblUserDetailedLogPrev] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "' GROUP BY ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses,CheckedOutDateOrg,LicenseSystem,ProjectID"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' UserID is copied with IDENTITY_INSERT, following the same one-table-at-a-time
                ' ON/OFF pattern.
                SQLwC.CommandText = "SET IDENTITY_INSERT " & NewDbName & "..[tblUserDetails] ON; INSERT INTO " & NewDbName & "..[tblUserDetails] (UserName,UserDescription1,UserDescription2,UserDescription3,UserID) SELECT UserName,UserDescription1,UserDescription2,UserDescription3,UserID FROM [tblUserDetails]; SET IDENTITY_INSERT " & NewDbName & "..[tblUserDetails] OFF"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' Only UserName and GroupId are taken, filling the new table by position. The
                ' GroupId values still match because tblGroups kept its ids.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblUserNameGroup] SELECT UserName,GroupId FROM [tblUserNameGroup]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' HostGroupId values match the tblHostGroups rows copied with their original ids.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblUserNameHostGroup] SELECT HostName,HostGroupId FROM [tblUserNameHostGroup]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[tblWildcard] SELECT * FROM [tblWildcard]"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                ' Rows are read from UserDetailedLogTemp in the current database, while the
                ' table's columns were cloned from DbName, so SELECT * fits only when the two have
                ' the same column layout.
                SQLwC.CommandText = "INSERT INTO " & NewDbName & "..[UserDetailedLogTemp] SELECT DISTINCT * FROM [UserDetailedLogTemp] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

        End If

        ' Delete mode copies nothing, so deleted rows survive only if an earlier copy run covered
        ' the same dates.
        If CheckBoxDelete.Checked = True Then

            ' Button2, Cancel, is the default button, so pressing Enter does not delete. On Cancel
            ' the cursor is reset and the connection closed before leaving.
            If (MessageBox.Show("Press OK if you want to delete data between these dates permanently", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Cancel) Then

                Me.Cursor = Cursors.Default
                conw.Close()
                Exit Sub

            End If


            Try
                ' The log and UserDetailedLogTemp deletes are gated by CheckBox1 and CheckBox2;
                ' the other deletes always run once the warning is accepted.
                If CheckBox1.Checked = True Then
                    SQLwC.CommandText = "DELETE FROM [log] WHERE [DateTime] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                    SQLwC.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                If CheckBox2.Checked = True Then
                    SQLwC.CommandText = "DELETE FROM [UserDetailedLogTemp] WHERE DateField BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                    SQLwC.ExecuteNonQuery()
                End If
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Removes the same LastDenial range that the copy step selects.
                SQLwC.CommandText = "DELETE FROM [tblDeniedUserLog] WHERE [LastDenial] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' The same pings inside the range as the copy step copies.
                SQLwC.CommandText = "DELETE FROM [tblPingedHosts] WHERE [PingDate] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                Dim SQLCopTable As String = String.Empty
                ' The delete is skipped when the current database has no
                ' tblUserCompleteDetailedLog, so a missing table raises no error.
                SQLCopTable = "IF (EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'tblUserCompleteDetailedLog'))begin  "
                SQLCopTable = SQLCopTable & "DELETE FROM [tblUserCompleteDetailedLog] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLCopTable = SQLCopTable & " end"
                SQLwC.CommandText = SQLCopTable
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try


            Try
                ' Each DELETE is a single statement in its own Try. If one fails, that table keeps
                ' its rows while the others are still pruned.
                SQLwC.CommandText = "DELETE FROM [tblUserDetailedLog] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

            Try
                SQLwC.CommandText = "DELETE FROM [tblUserDetailedLogPrev] WHERE [DateField] BETWEEN '" & DateStart & "' AND '" & DateStop & "'"
                SQLwC.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString())
            End Try

        End If

        ' Reached after either branch. "Ready.!" appears even when steps failed, since each error
        ' was already shown on its own.
        conw.Close()
        MessageBox.Show("Ready.!")

    End Sub

End Class
