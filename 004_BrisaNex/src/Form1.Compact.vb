Imports System.Data.OleDb
Imports System.IO
Imports ADOX
Imports JRO
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient


Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Runs the whole job on the UI thread. Several statements set CommandTimeout to 0, which lets
    ''' them run with no time limit, so the form stays busy until they finish.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Cancel leaves everything untouched. OK only lets the handler go on; it does not itself
        ' stop or check the services the message names.
        If MessageBox.Show("Before proceeding stop all FENROTOR services and start them after ready.", "FENROTOR FlexReport", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' A checked rbtnDBSQL sends the click down the SQL Server path, which ends at its own Exit
        ' Sub. Otherwise the Jet file path further down runs.
        If rbtnDBSQL.Checked = True Then
            ' An empty or whitespace-only location is refused before any connection is made,
            ' because the .BAK path is built from it.
            If String.IsNullOrEmpty(txtSQLBkpLoc.Text.Trim()) = True Then
                MessageBox.Show("Please select the backup file location")
                Exit Sub
            End If

            Dim cnSQL As SqlClient.SqlConnection
            Dim cmdSQL As SqlClient.SqlCommand
            Dim strSQLConQuery As String
            Dim strSQLBkpFilePath As String

            ' SQL_OpenDB supplies the connection, and it is opened inside the Try below. Any
            ' failure to open is reported as a missing database and ends the click.
            cnSQL = SQL_OpenDB()

            Try
                cnSQL.Open()
                cmdSQL = New SqlClient.SqlCommand("select getdate()", cnSQL)
                cmdSQL.CommandTimeout = 0
            Catch ex As Exception
                MessageBox.Show("Database doesn't exist, Check the inputs")
                Exit Sub
            End Try

            ' A location of D:\Bkp and a database name of Lic give D:\Bkp\Lic.BAK. A location of
            ' D:\Bkp\ gives the same path, because the separator is added only when the text lacks
            ' a trailing backslash.
            If txtSQLBkpLoc.Text.Trim().EndsWith("\") Then
                strSQLBkpFilePath = txtSQLBkpLoc.Text.Trim() + txtDBName.Text.Trim() + ".BAK"
            Else
                strSQLBkpFilePath = txtSQLBkpLoc.Text.Trim() + "\" + txtDBName.Text.Trim() + ".BAK"
            End If

            Try
                Try
                    ' A backup file with the same name is removed first so that BACKUP does not
                    ' append to it. If the delete fails, the error is shown and the backup still
                    ' runs.
                    If IO.File.Exists(strSQLBkpFilePath) Then IO.File.Delete(strSQLBkpFilePath)
                Catch ex As Exception
                    MessageBox.Show(ex.ToString())
                End Try
                ' The database name and the file path go in as parameters, and CommandTimeout 0
                ' lets the backup run with no time limit.
                cmdSQL = New SqlClient.SqlCommand("BACKUP DATABASE @DBName  TO DISK = @BkpFile with Compression", cnSQL)
                cmdSQL.CommandTimeout = 0
                cmdSQL.Parameters.AddWithValue("@DBName", txtDBName.Text.Trim())
                cmdSQL.Parameters.AddWithValue("@BkpFile", strSQLBkpFilePath)
                cmdSQL.ExecuteNonQuery()
                MessageBox.Show("BackUp Created")

            Catch ex As Exception
                ' If the compressed backup throws, the same command and parameters run again
                ' without the compression option. An error from this second attempt is not caught
                ' in this handler.
                cmdSQL.CommandText = "BACKUP DATABASE @DBName  TO DISK = @BkpFile"
                cmdSQL.ExecuteNonQuery()
                MessageBox.Show("BackUp Created")
            End Try

            ' The later statements reuse cmdSQL and take no parameters, so the two backup
            ' parameters are cleared here.
            cmdSQL.Parameters.Clear()

            Try
                Try
                    ' SQL Server allows one identity column per table, so a table that already has
                    ' one rejects this ALTER. Each table has its own Try, so that error is dropped
                    ' and the next table is still tried.
                    cmdSQL.CommandText = "alter table tblAppName add AppID int IDENTITY(1,1)"
                    cmdSQL.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdSQL.CommandText = "alter table tblServerNames add ServerID int IDENTITY(1,1)"
                    cmdSQL.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdSQL.CommandText = "alter table tblUserDetails add UserID int IDENTITY(1,1)"
                    cmdSQL.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdSQL.CommandText = "alter table tblHostDetails add HostID int IDENTITY(1,1)"
                    cmdSQL.ExecuteNonQuery()
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

            Try
                ' The INFORMATION_SCHEMA checks turn this batch and the ones after it into no-ops
                ' when the column or table already exists, so repeated clicks leave the schema as
                ' it is.
                strSQLConQuery = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS  WHERE TABLE_NAME = 'tblGroups' 
                                                  AND COLUMN_NAME = 'PropertiesID')
                                                    BEGIN
                                                        ALTER TABLE tblGroups
                                                        ADD PropertiesID INT; 
                                                    END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                strSQLConQuery = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS 
                                               WHERE TABLE_NAME = 'tblHostGroups' 
                                               AND COLUMN_NAME = 'PropertiesID')
                                BEGIN
                                    ALTER TABLE tblHostGroups
                                    ADD PropertiesID INT; 
                                END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                ' The rename runs before the add below. An existing ID column keeps its values
                ' under the name UserGroupID, and the IF NOT EXISTS in the next batch then skips
                ' adding a new identity column.
                strSQLConQuery = "IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS 
                                                   WHERE TABLE_NAME = 'tblUserNameGroup' 
                                                   AND COLUMN_NAME = 'ID')
                                    BEGIN
                                   EXEC sp_rename 'tblUserNameGroup.ID', 'UserGroupID', 'COLUMN';
                                    END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()

            Catch ex As Exception

            End Try

            Try
                ' Only a table that had neither ID nor UserGroupID gets a new identity column,
                ' numbered from 1. The same batch makes that column the primary key.
                strSQLConQuery = "If Not EXISTS (Select * FROM INFORMATION_SCHEMA.COLUMNS 
                                                   WHERE TABLE_NAME = 'tblUserNameGroup' 
                                                   And COLUMN_NAME = 'UserGroupID')
                                    BEGIN
                                        -- Add the New column
                                        ALTER TABLE tblUserNameGroup
                                        ADD UserGroupID INT IDENTITY(1, 1); -- IDENTITY makes it auto-increment
                                    
                                        -- Set the column as the primary key
                                        ALTER TABLE tblUserNameGroup
                                        ADD Constraint PK_tblUserNameGroup PRIMARY KEY (UserGroupID);
                                    End"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try


            Try
                ' This follows the same rename-then-add order as tblUserNameGroup, with
                ' UserNameHostGroupID as the resulting column.
                strSQLConQuery = "IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS 
                                                       WHERE TABLE_NAME = 'tblUserNameHostGroup' 
                                                       AND COLUMN_NAME = 'ID')
                                        BEGIN

                                             EXEC sp_rename 'tblUserNameHostGroup.ID', 'UserNameHostGroupID', 'COLUMN';
                                  
                                        END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                strSQLConQuery = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS 
                                                       WHERE TABLE_NAME = 'tblUserNameHostGroup' 
                                                       AND COLUMN_NAME = 'UserNameHostGroupID')
                                        BEGIN
                                            -- Add the new column
                                            ALTER TABLE tblUserNameHostGroup
                                            ADD UserNameHostGroupID INT IDENTITY(1,1); -- IDENTITY makes it auto-increment
                                        
                                            -- Set the column as the primary key
                                            ALTER TABLE tblUserNameHostGroup
                                            ADD CONSTRAINT PK_tblUserNameHostGroup PRIMARY KEY (UserNameHostGroupID);
                                        END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            Try
                ' tblPropertiesList is created, with an identity primary key, only when no table
                ' of that name exists. The Jet path creates the same columns further down.
                strSQLConQuery = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'tblPropertiesList')
                                                BEGIN
                                                    -- Create the table if it does not exist
                                                   CREATE TABLE [dbo].[tblPropertiesList](
                                                	[PropertiesID] [int] IDENTITY(1,1) NOT NULL,
                                                	[PropertiesName] [varchar](200) NULL,
                                                	[Updated_On] [datetime] NULL,
                                                	[PropertiesType] [varchar](50) NULL,
                                                 CONSTRAINT [PK_tblPropertiesList] PRIMARY KEY CLUSTERED 
                                                (
                                                	[PropertiesID] ASC
                                                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                                                ) ON [PRIMARY]
                                                
                                                END"


                cmdSQL.CommandText = strSQLConQuery
                cmdSQL.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            ' Pruning copies the non-zero rows to tblLogTemp, drops log, and copies them back.
            ' stepsDone counts the steps that succeeded, and all four give stepsDone = 4; each step
            ' runs only when the ones before it succeeded.
            Try
                ' CheckBoxDelete0 also controls the pruning on the Jet path. Here each row is kept
                ' or removed by its own UsedLic value.
                If CheckBoxDelete0.Checked = True Then
                    Dim stepsDone As Integer = 0
                    Try
                        ' SELECT INTO creates tblLogTemp, so it fails if a tblLogTemp is left over
                        ' from an earlier run. stepsDone then stays 0 and log is not dropped.
                        cmdSQL = New SqlClient.SqlCommand("select * into tblLogTemp from log where UsedLic <> 0", cnSQL)
                        cmdSQL.CommandTimeout = 0
                        cmdSQL.ExecuteNonQuery()
                        stepsDone += 1
                    Catch ex As Exception
                    End Try

                    Try
                        ' log is kept unless its rows were copied to tblLogTemp just now.
                        If stepsDone <> 1 Then Exit Try
                        cmdSQL = New SqlClient.SqlCommand("drop table log", cnSQL)
                        cmdSQL.ExecuteNonQuery()
                        stepsDone += 1
                    Catch ex As Exception
                    End Try

                    Try
                        If stepsDone <> 2 Then Exit Try
                        ' SELECT INTO recreates log with the columns and rows of tblLogTemp. It
                        ' does not carry over the indexes or constraints of the dropped table.
                        cmdSQL = New SqlClient.SqlCommand("select * into log from tblLogTemp", cnSQL)
                        cmdSQL.CommandTimeout = 0
                        cmdSQL.ExecuteNonQuery()
                        stepsDone += 1
                    Catch ex As Exception
                        ' At this point log has been dropped and the kept rows exist only in
                        ' tblLogTemp. The handler therefore closes the connection and stops,
                        ' leaving tblLogTemp in place.
                        MsgBox("Problem to optimize the log table. Restore the backup and contact FENROTOR World.")
                        cnSQL.Close()
                        Exit Sub
                    End Try
                    Try
                        If stepsDone <> 3 Then Exit Try
                        cmdSQL = New SqlClient.SqlCommand("drop table tblLogTemp", cnSQL)
                        cmdSQL.ExecuteNonQuery()
                        stepsDone += 1
                    Catch ex As Exception
                    End Try

                    ' Any shortfall falls back to deleting the zero rows in place. For example, a
                    ' failed first step leaves stepsDone at 0, and the delete prunes the original
                    ' log. A failed final drop leaves stepsDone at 3, and the delete runs on the
                    ' rebuilt log, which holds no zero rows.
                    If stepsDone <> 4 Then
                        Try
                            cmdSQL = New SqlClient.SqlCommand("delete from log where UsedLic = 0", cnSQL)
                            cmdSQL.CommandTimeout = 0
                            cmdSQL.ExecuteNonQuery()
                            stepsDone += 1
                        Catch ex As Exception

                        End Try

                    End If
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString())
            End Try

            ' Closing here ends the SQL Server path, so none of the Jet file steps below run for
            ' it.
            cnSQL.Close()
            Exit Sub

        End If

        Dim DBName As String

        ' The Access path treats the text box as a full file path. The names below are derived
        ' from it by putting a suffix in place of its extension. For example, "C:\Data\Lic.mdb" gives
        ' "C:\Data\Lic-temp.mdb", "C:\Data\Lic_compacted.mdb" and "C:\Data\Lic_old.mdb".
        DBName = TextBoxMain.Text
        ' A missing file ends the click before the cursor changes or anything is written.
        If Not File.Exists(DBName) Then
            MsgBox("This file does not exist" & vbCrLf & DBName, MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If


        ' Every Exit Sub below sets the cursor back to Default before leaving.
        Me.Cursor = Cursors.WaitCursor


        ' For example, C:\Data\Lic.mdb gives C:\Data\Lic.mdb.bak. Answering No skips the backup,
        ' and the compaction still goes ahead.
        If (MsgBox("Do you want to create a backup file named as below?" & vbCrLf & DBName & ".bak", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

            Try
                ' Any existing .bak is deleted first, and the error raised when there is none is
                ' ignored.
                My.Computer.FileSystem.DeleteFile(DBName & ".bak")
            Catch ex As Exception

            End Try

            Try
                My.Computer.FileSystem.CopyFile(DBName, DBName & ".bak", True)
            Catch ex As Exception
                MsgBox("Problem with creating backup: " & ex.ToString)
            End Try

            ' A failed copy only shows a message, so whether the .bak file exists is what decides
            ' whether to stop.
            If Not File.Exists(DBName & ".bak") Then
                MsgBox("This file could not be backuped" & vbCrLf & DBName & vbCrLf & "to" & DBName & ".bak", MsgBoxStyle.Critical, "Error")
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

        End If

        Try
            ' Opening the file for Append with read-write access works as a lock test. If another
            ' process holds the file, FileOpen throws and the click ends. The Finally closes file
            ' number 3 in both cases, even after the Exit Sub in the Catch.
            FileOpen(3, DBName, OpenMode.Append, OpenAccess.ReadWrite)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("The database must not be in use or locked." & vbCrLf & DBName, MsgBoxStyle.Exclamation)
            Exit Sub
        Finally
            FileClose(3)
        End Try

        Try
            ' The same lock test is applied to the -temp.mdb sibling, because that file is
            ' compacted and replaced along with the main one.
            FileOpen(3, Path.ChangeExtension(DBName, Nothing) & "-temp.mdb", OpenMode.Append, OpenAccess.ReadWrite)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("The database must not be in use or locked." & vbCrLf & Path.ChangeExtension(DBName, Nothing) & "-temp.mdb", MsgBoxStyle.Exclamation)
            Exit Sub
        Finally
            FileClose(3)
        End Try

        Dim NewDbName As String
        ' The compacted copy is written beside the original, for example
        ' C:\Data\Lic_compacted.mdb. A leftover copy is deleted first because the compaction
        ' target must not already exist.
        NewDbName = Path.ChangeExtension(DBName, Nothing) & "_compacted.mdb"
        Dim bCompacted As Boolean

        Try
            If File.Exists(NewDbName) Then
                My.Computer.FileSystem.DeleteFile(NewDbName)
            End If
            Dim myJet As JetEngine = New JetEngineClass
            ' JRO compacts the source into the new file, and Engine Type=5 selects the Jet 4.0
            ' format. bCompacted is set only if this call returns, and it alone decides whether
            ' the swap below runs.
            myJet.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBName, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NewDbName & ";Jet OLEDB:Engine Type=5")
            bCompacted = True
        Catch ex As Exception
            MsgBox("Problem to compact the database" & vbCrLf & NewDbName & vbCrLf & ex.Message)
        End Try

        Try
            ' Replace turns Lic_compacted.mdb into Lic_compacted-temp.mdb, which is the target for
            ' compacting Lic-temp.mdb. No flag records whether this compaction worked.
            If File.Exists(NewDbName.Replace(".mdb", "-temp.mdb")) Then
                My.Computer.FileSystem.DeleteFile(NewDbName.Replace(".mdb", "-temp.mdb"))
            End If
            Dim myJet As JetEngine = New JetEngineClass
            myJet.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.ChangeExtension(DBName, Nothing) & "-temp.mdb", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NewDbName.Replace(".mdb", "-temp.mdb") & ";Jet OLEDB:Engine Type=5")
        Catch ex As Exception
            MsgBox("Problem to compact the database" & vbCrLf & NewDbName.Replace(".mdb", "-temp.mdb") & vbCrLf & ex.Message)
        End Try


        ' This swaps the files: the original becomes "_old", the compacted copy takes the original
        ' name, and "_old" is deleted. If the second rename fails, the original database is left
        ' only under the "_old" name. Without a compacted copy nothing is swapped.
        Try
            If Not bCompacted Then Exit Try
            Dim OldDbName As String = Path.ChangeExtension(DBName, Nothing) & "_old.mdb"
            If File.Exists(OldDbName) Then
                My.Computer.FileSystem.DeleteFile(OldDbName)
            End If
            My.Computer.FileSystem.RenameFile(DBName, My.Computer.FileSystem.GetName(OldDbName))
            My.Computer.FileSystem.RenameFile(NewDbName, My.Computer.FileSystem.GetName(DBName))

            My.Computer.FileSystem.DeleteFile(OldDbName)
        Catch ex As Exception
            MsgBox("Problem to rename " & NewDbName & " to " & DBName & vbCrLf & ex.Message)
        End Try

        Try
            Try
                ' FileClose(3) releases file number 3 in case it is still open before the old
                ' -temp.mdb is deleted. A failed delete is ignored, and the rename below is still
                ' tried.
                FileClose(3)
                My.Computer.FileSystem.DeleteFile(Path.ChangeExtension(DBName, Nothing) & "-temp.mdb")
            Catch ex As Exception
            End Try
            ' The compacted Lic_compacted-temp.mdb takes the name Lic-temp.mdb. RenameFile expects
            ' a bare file name as its second argument, which is why GetName is used.
            My.Computer.FileSystem.RenameFile(NewDbName.Replace(".mdb", "-temp.mdb"), My.Computer.FileSystem.GetName(Path.ChangeExtension(DBName, Nothing) & "-temp.mdb"))

        Catch ex As Exception
            MsgBox("Problem to rename " & NewDbName.Replace(".mdb", "-temp.mdb") & " to " & Path.ChangeExtension(DBName, Nothing) & "-temp.mdb" & vbCrLf & ex.Message)
        End Try

        Dim myConnection As OleDbConnection
        ' All upgrade statements below run through one reused OleDbCommand on the connection that
        ' ADONET_OpenDB returns for the swapped-in file.
        myConnection = ADONET_OpenDB(DBName)

        Dim myCommand As OleDbCommand
        myCommand = New OleDbCommand
        myCommand.Connection = myConnection

        Try
            ' In Jet SQL, WITH COMPRESSION turns on Unicode compression for a text column, COUNTER
            ' is an autonumber, and WITH PRIMARY makes defindex the primary key. If the table
            ' already exists, the CREATE throws and the Catch upgrades the table instead.
            myCommand.CommandText = "CREATE TABLE tblUserDetailedLog (ServerName nvarchar(100) WITH COMPRESSION NOT NULL, UserName nvarchar(100) WITH COMPRESSION NOT NULL, UserHost nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, DateField date, LingerDate date, CheckedOutDate date, LicHandle INTEGER, Licenses INTEGER, ID COUNTER, ProjectID INTEGER)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch
            Try
                Try
                    ' Each column that an older tblUserDetailedLog may lack is added in its own
                    ' Try. An ALTER for a column that is already there fails and is ignored.
                    myCommand.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN LicHandle INTEGER"
                    myCommand.ExecuteNonQuery()
                Catch ex As Exception
                End Try
                Try
                    myCommand.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN Licenses INTEGER"
                    myCommand.ExecuteNonQuery()
                Catch ex As Exception
                End Try
                Try
                    myCommand.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN ID COUNTER"
                    myCommand.ExecuteNonQuery()
                Catch ex As Exception
                End Try
                Try
                    myCommand.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN ProjectID INTEGER"
                    myCommand.ExecuteNonQuery()
                Catch ex As Exception
                End Try

                ' The index is dropped and rebuilt so that it covers the listed columns, including
                ' LicHandle added above. A failure here skips only the rest of this upgrade.
                myCommand.CommandText = "DROP INDEX defindex ON tblUserDetailedLog"
                myCommand.ExecuteNonQuery()
                myCommand.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End Try


        Try
            myCommand.CommandText = "CREATE TABLE tblUserDetailedLogPrev (ServerName nvarchar(100) WITH COMPRESSION, UserName nvarchar(100) WITH COMPRESSION, UserHost nvarchar(100) WITH COMPRESSION, AppName nvarchar(100) WITH COMPRESSION, DateField date, LingerDate date, CheckedOutDate date, LicHandle INTEGER, Licenses INTEGER, CheckedOutDateOrg date, LicenseSystem nvarchar(100) WITH COMPRESSION, ProjectID INTEGER)"
            myCommand.ExecuteNonQuery()
        Catch
            ' An existing tblUserDetailedLogPrev gets the two columns the CREATE would have
            ' included. Either ALTER fails when its column is already there, and that error is
            ' ignored.
            Try
                myCommand.CommandText = "ALTER TABLE tblUserDetailedLogPrev ADD LicenseSystem nvarchar(100) WITH COMPRESSION"
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                myCommand.CommandText = "ALTER TABLE tblUserDetailedLogPrev ADD COLUMN ProjectID INTEGER"
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblDeniedUserLog (UserName nvarchar(100) WITH COMPRESSION NOT NULL, HostName nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, FirstDenial date, LastDenial date, OUT date, Denials INTEGER)"
            myCommand.ExecuteNonQuery()
            ' The table and its index share one Try, so the index is created only when the table
            ' is new.
            myCommand.CommandText = "CREATE INDEX PrimaryKey ON tblDeniedUserLog (UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            ' The three type changes share one Try, so the first failure skips the rest. Only
            ' OleDbException is caught here; any other exception leaves the handler.
            myCommand.CommandText = "ALTER TABLE log ALTER COLUMN MaxLic INTEGER"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "ALTER TABLE log ALTER COLUMN UsedLic INTEGER"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "ALTER TABLE log ALTER COLUMN Linger INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As OleDb.OleDbException
        End Try

        'Verson 4.0.5
        Try
            ' From here on, each column or table addition is independent. On a repeat run these
            ' statements meet objects that already exist, and the errors are swallowed.
            myCommand.CommandText = "ALTER TABLE tblGroups ADD COLUMN MaxLic INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblHostGroups ADD COLUMN MaxLic INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblServerNames ADD COLUMN MaxLic INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.1.0
        Try
            myCommand.CommandText = "ALTER TABLE tblServerNames ADD COLUMN EmailNotificationPing YESNO"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ADD COLUMN EmailNotificationLicensesMax INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ADD COLUMN EmailNotificationDenials YESNO"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ADD COLUMN MaxLic INTEGER"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.2
        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ADD COLUMN PriceFactorPerHour REAL"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.3
        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ADD COLUMN DisplayAsUser INTEGER DEFAULT 0"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            ' AppName and Description are widened to 255 characters before the UPDATE that trims
            ' them.
            myCommand.CommandText = "ALTER TABLE tblAppName ALTER COLUMN AppName TEXT(255);"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblAppName ALTER COLUMN Description TEXT(255);"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            ' Trim removes leading and trailing spaces from AppName and Description in every row,
            ' so names that differ only by padding become equal.
            myCommand.CommandText = "UPDATE tblAppName SET tblAppName.AppName = Trim([AppName]), tblAppName.Description = Trim([Description]);"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblPingedHosts (ServerName nvarchar(100) WITH COMPRESSION NOT NULL, UserName nvarchar(100) WITH COMPRESSION NOT NULL, UserHost nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, CheckedOutDate date, LingerDate date, LicHandle INTEGER, PingDate date, PingResult nvarchar(100) WITH COMPRESSION)"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.4

        Try
            myCommand.CommandText = "CREATE TABLE tblAppGroups (AppGroupName nvarchar(100) WITH COMPRESSION NOT NULL," & _
                "Description nvarchar(255) WITH COMPRESSION,MaxLic INTEGER)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX PrimaryKey ON tblAppGroups (AppGroupName) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblAppGroupsJunction (AppGroupName nvarchar(100) WITH COMPRESSION NOT NULL," & _
                "AppName INTEGER)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX PrimaryKey ON tblAppGroupsJunction (AppGroupName,AppName) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblServerGroups (ServerGroupName nvarchar(100) WITH COMPRESSION NOT NULL," & _
                "Description nvarchar(255) WITH COMPRESSION,MaxLic INTEGER)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX PrimaryKey ON tblServerGroups (ServerGroupName) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblServerGroupsJunction (ServerGroupName nvarchar(100) WITH COMPRESSION NOT NULL," & _
              "ServerName LONG)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX PrimaryKey ON tblServerGroupsJunction (ServerGroupName,ServerName) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "CREATE TABLE tblWildcard (ItemType nvarchar(10) WITH COMPRESSION NOT NULL," & _
              "Wildcard nvarchar(100) WITH COMPRESSION NOT NULL,ItemGroup nvarchar(100) WITH COMPRESSION NOT NULL)"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.5.5
        Try
            ' AUTOINCREMENT numbers the projects, IsActive defaults to 1, and the unique index
            ' rejects a second project with the same name. All three statements share a Try, so an
            ' existing table skips both indexes.
            myCommand.CommandText = "CREATE TABLE tblProjects (ProjectID AUTOINCREMENT,Project nvarchar(50) WITH COMPRESSION NOT NULL,IsActive SMALLINT DEFAULT 1)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX PrimaryID ON tblProjects (ProjectID) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX unique ON tblProjects (Project) WITH UNIQUE"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Version 4.5.5
        Try
            myCommand.CommandText = "ALTER TABLE tblHostDetails ADD COLUMN HostIPv4 nvarchar(15) WITH COMPRESSION"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblHostDetails ADD COLUMN HostIPv6 nvarchar(39) WITH COMPRESSION"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            ' ExecuteNonQuery on this SELECT is only a probe. It throws when the column is
            ' missing, which triggers the add and then a second probe. A failed second probe is
            ' the only case in this block that is reported to the user.
            myCommand.CommandText = "SELECT COUNT(LicHandle) AS num FROM tblUserDetailedLog"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                myCommand.CommandText = "Alter Table tblUserDetailedLog Add Column LicHandle INTEGER"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
            End Try
            Try
                myCommand.CommandText = "SELECT COUNT(LicHandle) AS num FROM tblUserDetailedLog"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
                MsgBox("Error: LicHandle column non existing in tblUserDetailedLog and could not be added.")
            End Try
        End Try

        Try
            ' The same probe, add and re-probe pattern is used here for MaxLic in tblGroups, and
            ' the blocks that follow repeat it for other columns.
            myCommand.CommandText = "SELECT COUNT(MaxLic) AS num FROM tblGroups"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                myCommand.CommandText = "Alter Table tblGroups Add Column MaxLic INTEGER"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
            End Try
            Try
                myCommand.CommandText = "SELECT COUNT(MaxLic) AS num FROM tblGroups"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
                MsgBox("Error: MaxLic column non existing in tblGroups and could not be added.")
            End Try
        End Try

        Try
            myCommand.CommandText = "SELECT COUNT(MaxLic) AS num FROM tblHostGroups"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                myCommand.CommandText = "Alter Table tblHostGroups Add Column MaxLic INTEGER"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
            End Try
            Try
                myCommand.CommandText = "SELECT COUNT(MaxLic) AS num FROM tblHostGroups"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
                MsgBox("Error: MaxLic column non existing in tblHostGroups and could not be added.")
            End Try
        End Try

        Try
            myCommand.CommandText = "SELECT COUNT(Licenses) AS num FROM tblUserDetailedLog"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                myCommand.CommandText = "Alter Table tblUserDetailedLog Add Column Licenses INTEGER"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
            End Try
            Try
                myCommand.CommandText = "SELECT COUNT(Licenses) AS num FROM tblUserDetailedLog"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
                MsgBox("Error: Licenses column non existing in tblUserDetailedLog and could not be added.")
            End Try
        End Try

        Try
            myCommand.CommandText = "SELECT COUNT(ID) AS num FROM tblUserDetailedLog"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                myCommand.CommandText = "Alter Table tblUserDetailedLog Add Column ID COUNTER"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
            End Try
            Try
                myCommand.CommandText = "SELECT COUNT(ID) AS num FROM tblUserDetailedLog"
                myCommand.ExecuteNonQuery()
            Catch ex2 As Exception
                MsgBox("Error: ID column non existing in tblUserDetailedLog and could not be added.")
            End Try
        End Try

        Try
            ' Junction rows that still hold names are rewritten to numeric IDs. An AppName that
            ' matches tblAppName.AppName becomes that row's AppID, and rows with no matching name
            ' are left as they were.
            myCommand.CommandText = "UPDATE tblAppGroupsJunction as agj INNER JOIN tblAppName as apptbl ON agj.AppName = apptbl.AppName SET agj.AppName = apptbl.AppID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "UPDATE tblServerGroupsJunction as sgj INNER JOIN tblServerNames as srvrtbl ON sgj.ServerName = srvrtbl.ServerName SET sgj.ServerName = srvrtbl.ServerID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "UPDATE tblUserNameGroup as ugj INNER JOIN tblUserDetails as usrtbl ON ugj.UserName = usrtbl.UserName SET ugj.UserName = usrtbl.UserID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "UPDATE tblUserNameHostGroup as hgj INNER JOIN tblHostDetails as hsttbl ON hgj.HostName = hsttbl.HostName SET hgj.HostName = hsttbl.HostID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            ' These changes to LONG come after the ID rewrites above. Run first, they would meet
            ' the name text still stored in these columns.
            myCommand.CommandText = "ALTER TABLE tblUserNameGroup ALTER COLUMN UserName LONG"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblServerGroupsJunction ALTER COLUMN ServerName LONG"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblUserNameHostGroup ALTER COLUMN HostName LONG"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblAppGroupsJunction ALTER COLUMN AppName LONG"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            ' Unlike the SQL Server path, the old ID column is dropped here and UserGroupID is
            ' added as a new AUTOINCREMENT column. Its numbers are assigned afresh rather than
            ' carried over from ID.
            myCommand.CommandText = "ALTER TABLE tblUserNameGroup DROP COLUMN ID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblUserNameGroup ADD UserGroupID INT AUTOINCREMENT"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            ' tblUserNameHostGroup gets the same drop-and-add treatment as tblUserNameGroup.
            myCommand.CommandText = "ALTER TABLE tblUserNameHostGroup DROP COLUMN ID"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblUserNameHostGroup ADD UserNameHostGroupID INT AUTOINCREMENT"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblHostGroups ADD PropertiesID INT"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "ALTER TABLE tblGroups ADD PropertiesID INT"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            ' This is the Jet counterpart of the SQL Server tblPropertiesList. If the table
            ' already exists, the CREATE fails and the table is left as it is.
            myCommand.CommandText = "CREATE TABLE tblPropertiesList (
                            PropertiesID AUTOINCREMENT PRIMARY KEY,
                            PropertiesName TEXT(200),
                            Updated_On DATETIME,
                            PropertiesType TEXT(50)
                        )"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            ' Work tables left by an earlier run are dropped so that the CREATE and SELECT INTO
            ' steps below do not meet an existing table. Dropping a table that is absent fails
            ' silently.
            myCommand.CommandText = "DROP TABLE tblUserDetailedLogTmp"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "DROP TABLE tblUserLog"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "DROP TABLE tblUserDetailedLogTmp"
            myCommand.ExecuteNonQuery()
        Catch
        End Try

        Try
            myCommand.CommandText = "DROP TABLE logTmp"
            myCommand.ExecuteNonQuery()
        Catch
        End Try


        Try
            ' The work table repeats the layout and primary index of tblUserDetailedLog. A failure
            ' here only shows a message, and the steps continue.
            myCommand.CommandText = "CREATE TABLE tblUserDetailedLogTmp (ServerName nvarchar(100) WITH COMPRESSION NOT NULL, UserName nvarchar(100) WITH COMPRESSION NOT NULL, UserHost nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, DateField date, LingerDate date, CheckedOutDate date, LicHandle INTEGER, Licenses INTEGER, ID COUNTER, ProjectID INTEGER)"
            myCommand.ExecuteNonQuery()
            myCommand.CommandText = "CREATE INDEX defindex ON tblUserDetailedLogTmp (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Problem to create and add index to table tblUserDetailedLogTmp")
        End Try

        'Version 4.4

        Try
            ' Grouping collapses rows that differ only in DateField into one row holding the
            ' largest DateField. For example, two otherwise equal rows with DateField day 1 and
            ' day 3 become one row with day 3. ID is renumbered by COUNTER. Licenses is copied
            ' and grouped on like the other columns.
            myCommand.CommandText = "INSERT INTO tblUserDetailedLogTmp (ServerName, UserName, UserHost, AppName, DateField, LingerDate, CheckedOutDate, LicHandle, Licenses, ProjectID) SELECT ServerName, UserName, UserHost, AppName, Max(DateField) AS MaxDateField, LingerDate, CheckedOutDate, LicHandle, Licenses, ProjectID FROM tblUserDetailedLog GROUP BY ServerName, UserName, UserHost, AppName, LingerDate, CheckedOutDate, LicHandle, Licenses, ProjectID"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Problem to add data to table tblUserDetailedLogTmp")
            ' tblUserDetailedLog is not replaced by a work table that lacks its rows.
            Me.Cursor = Cursors.Default
            ADONET_CloseDB(myConnection)
            Exit Sub
        End Try

        Call CreateTempDatabase(DBName)
        ' These two calls run on the still-open connection, after the work table is filled and
        ' before log is pruned.
        Call CreateLinkUserDetailedLogTemp(myConnection, DBName)

        If CheckBoxDelete0.Checked = True Then
            Try
                ' Rows are kept by their (DateTime, AppName) group, not one at a time. A group
                ' whose UsedLic values sum to more than 0 keeps all its rows. For example, rows
                ' with UsedLic 0 and 2 at the same DateTime and AppName are both kept, while a
                ' group of only zeros is removed.
                myCommand.CommandText = "SELECT log.* INTO logTmp FROM log INNER JOIN (SELECT log.DateTime, log.AppName " & _
                    "FROM log GROUP BY log.DateTime, log.AppName HAVING (((Sum(log.UsedLic))>0))) AS Query1 " & _
                    "ON (log.DateTime = Query1.DateTime) AND (log.AppName = Query1.AppName)"
                myCommand.ExecuteNonQuery()

                ' log is emptied and refilled rather than dropped, so its own definition stays. An
                ' error after the DELETE leaves log empty and the kept rows in logTmp, which is
                ' why the failure message asks for a restore.
                myCommand.CommandText = "DELETE log.* FROM log"
                myCommand.ExecuteNonQuery()

                myCommand.CommandText = "INSERT INTO log SELECT * FROM logTmp"
                myCommand.ExecuteNonQuery()

                myCommand.CommandText = "DROP TABLE logTmp"
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox("Problem to optimize the log table. Restore the backup and contact FENROTOR World.")
                Me.Cursor = Cursors.Default
                ADONET_CloseDB(myConnection)
                Exit Sub
            End Try
        End If

        Try
            ' tblUserDetailedLog is replaced by the grouped rows. It is dropped, recreated from
            ' the work table by SELECT INTO and given back its primary index, and then the work
            ' table is dropped.
            myCommand.CommandText = "DROP TABLE tblUserDetailedLog"
            myCommand.ExecuteNonQuery()

            myCommand.CommandText = "SELECT * INTO tblUserDetailedLog FROM tblUserDetailedLogTmp"
            myCommand.ExecuteNonQuery()

            ' SELECT INTO copies no index, so defindex is created again on the new table.
            myCommand.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"
            myCommand.ExecuteNonQuery()

            myCommand.CommandText = "DROP TABLE tblUserDetailedLogTmp"
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("Problem to move data back from tblUserDetailedLogIndexed to tblUserDetailedLog" & vbCrLf & "Restore the backup database")
            Me.Cursor = Cursors.Default
            ADONET_CloseDB(myConnection)
            Exit Sub
        End Try

        ' The connection is closed before compacting, because JRO needs the file closed to compact
        ' it.
        ADONET_CloseDB(myConnection)

        ' The compact-and-swap runs a second time, on the file as rebuilt above. bCompacted is
        ' reset so that only the result of this compaction decides whether the swap below runs.
        NewDbName = Path.ChangeExtension(DBName, Nothing) & "_compacted.mdb"
        bCompacted = False

        Try
            If File.Exists(NewDbName) Then
                My.Computer.FileSystem.DeleteFile(NewDbName)
            End If
            Dim myJet As JetEngine = New JetEngineClass
            myJet.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBName, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NewDbName & ";Jet OLEDB:Engine Type=5")
            bCompacted = True
        Catch ex As Exception
            MsgBox("Problem to compact the database" & vbCrLf & NewDbName & vbCrLf & ex.Message)
        End Try

        Try
            If File.Exists(NewDbName.Replace(".mdb", "-temp.mdb")) Then
                My.Computer.FileSystem.DeleteFile(NewDbName.Replace(".mdb", "-temp.mdb"))
            End If
            Dim myJet As JetEngine = New JetEngineClass
            myJet.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.ChangeExtension(DBName, Nothing) & "-temp.mdb", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NewDbName.Replace(".mdb", "-temp.mdb") & ";Jet OLEDB:Engine Type=5")
        Catch ex As Exception
            MsgBox("Problem to compact the database" & vbCrLf & NewDbName.Replace(".mdb", "-temp.mdb") & vbCrLf & ex.Message)
        End Try

        Try
            If Not bCompacted Then Exit Try
            Dim OldDbName As String = Path.ChangeExtension(DBName, Nothing) & "_old.mdb"
            If File.Exists(OldDbName) Then
                My.Computer.FileSystem.DeleteFile(OldDbName)
            End If
            My.Computer.FileSystem.RenameFile(DBName, My.Computer.FileSystem.GetName(OldDbName))
            My.Computer.FileSystem.RenameFile(NewDbName, My.Computer.FileSystem.GetName(DBName))

            My.Computer.FileSystem.DeleteFile(OldDbName)
        Catch ex As Exception
            MsgBox("Problem to rename " & NewDbName & " to " & DBName & vbCrLf & ex.Message)
        End Try

        ' Unlike the first pass, deleting the old temp file and renaming the temp copy have
        ' separate Try blocks, so a failed rename gets its own message.
        Try
            My.Computer.FileSystem.DeleteFile(Path.ChangeExtension(DBName, Nothing) & "-temp.mdb")
        Catch
        End Try
        Try
            My.Computer.FileSystem.RenameFile(NewDbName.Replace(".mdb", "-temp.mdb"), My.Computer.FileSystem.GetName(Path.ChangeExtension(DBName, Nothing) & "-temp.mdb"))
        Catch ex As Exception
            MsgBox("Problem to rename " & NewDbName.Replace(".mdb", "-temp.mdb") & " to " & Path.ChangeExtension(DBName, Nothing) & "-temp.mdb" & vbCrLf & ex.Message)
        End Try

        ' The picker values are read before refreshinfo and written back after it, so the chosen
        ' date range ends as it was, whatever that call sets.
        Dim currentDT1 As DateTime = DateTimePicker1.Value
        Dim currentDT2 As DateTime = DateTimePicker2.Value

        refreshinfo(False)

        DateTimePicker1.Value = currentDT1
        DateTimePicker2.Value = currentDT2

        Me.Cursor = Cursors.Default

        MsgBox("Ready!")

    End Sub
End Class
