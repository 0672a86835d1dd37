' Creates and maintains a companion Jet database whose path is the main database path with
' "-temp.mdb" in place of its extension, fills it with a fixed set of working tables and one
' index, and links two of those tables into the main database. CreateTempDatabase builds the temp
' file from scratch. CreateLinkUserDetailedLogTemp opens an existing temp file, adds what may be
' missing, then replaces the links in the main database. Each DDL statement runs in its own Try,
' so one failure (usually an object that already exists) never stops the others. The file also
' holds form handlers for the application checklist, the database path box and the database type
' radio buttons.
Imports System.Data.OleDb
Imports ADODB
Imports ADOX
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its text is written to the registry on every change; see TextBoxMain_TextChanged.
    ''' </summary>
    Friend WithEvents TextBoxMain As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The select-all and deselect menu handlers check or uncheck every item here.
    ''' </summary>
    Friend WithEvents CheckedListBoxApplications As System.Windows.Forms.CheckedListBox
    ''' <summary>
    ''' grpBoxSQL and grpBoxAccess are enabled or disabled in turn by rbtnDBSQL_CheckedChanged.
    ''' </summary>
    Friend WithEvents grpBoxSQL As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnDBAccess As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDBSQL As System.Windows.Forms.RadioButton
    Friend WithEvents grpBoxAccess As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Returns "" on success or the exception message when opening the main database or the ADOX
    ''' setup fails. Failures of single schema or link steps are swallowed. cnnOleDb is used only
    ''' for its DataSource and is not opened here. The temp path for the DDL comes from that
    ''' DataSource, while the link target comes from dbn, so both point at the same file only when
    ''' dbn and DataSource name the same database.
    ''' </summary>
    Public Function CreateLinkUserDetailedLogTemp(ByVal cnnOleDb As System.Data.OleDb.OleDbConnection, ByVal dbn As String) As String
        Try
            Dim cn As New ADODB.Connection
            Dim tbl As New ADOX.Table
            Dim cat As New ADOX.Catalog
            Dim strcnn As String
            ' This one string serves twice: with the path swapped it opens the temp file, and
            ' unchanged it opens the main database through ADODB for the catalog work.
            strcnn = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & cnnOleDb.DataSource & ";" & _
                    "Jet OLEDB:Engine Type=4"

            ' The temp file path is the main path with its extension replaced by "-temp.mdb", e.g.
            ' C:\data\report.mdb (or REPORT.MDB) becomes C:\data\report-temp.mdb.
            Dim cnnTemp As New System.Data.OleDb.OleDbConnection(strcnn.Replace(cnnOleDb.DataSource, IO.Path.ChangeExtension(cnnOleDb.DataSource, Nothing) & "-temp.mdb"))
            ' If the temp file cannot be opened, the bare Catch skips every schema step and the
            ' method goes on to the linking below.
            Try
                cnnTemp.Open()
                Dim cmdOleDbTemp As New System.Data.OleDb.OleDbCommand
                cmdOleDbTemp.Connection = cnnTemp
                Try
                    ' Brings an older UserDetailedLogTemp up to the CreateTempDatabase layout;
                    ' where ProjectID already exists the ALTER fails and is ignored.
                    cmdOleDbTemp.CommandText = "ALTER TABLE UserDetailedLogTemp ADD COLUMN ProjectID INTEGER"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    ' From here the statements repeat the CreateTempDatabase list, apart from
                    ' creating UserDetailedLogTemp, so a temp file missing any of these tables
                    ' gets them, and existing ones raise errors that are discarded.
                    cmdOleDbTemp.CommandText = "CREATE TABLE SamplingInterval (SamplingInterval INTEGER)"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    ' Fails and is ignored if the index already exists or UserDetailedLogTemp is
                    ' absent.
                    cmdOleDbTemp.CommandText = "CREATE INDEX [IX_UserDetailedLogTemp] ON [UserDetailedLogTemp] ([ServerName] ASC,[AppName] ASC,[DateField] ASC,[Licenses] ASC,[LingerValue] ASC,[UserHost] ASC,[UserName] ASC)"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempAppName(AppName nvarchar(100),Description nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempServerName(ServerName nvarchar(100),Description nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempFeatureGroups(AppGroupName nvarchar(100),AppName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempServerGroups(ServerGroupName nvarchar(100),ServerName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempFeatureServer(AppName nvarchar(100),ServerName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempDetailedLog(AppName nvarchar(100),ServerName nvarchar(100),UserName nvarchar(100),HostName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempUserName(UserName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempHostName(HostDesc nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempGroupName(UserName nvarchar(100),GroupId int,UserDescription nvarchar(100),GroupName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempHostGroupName(HostName nvarchar(100),HostGroupId int,HostDescription nvarchar(100),HostGroupName nvarchar(100))"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    cmdOleDbTemp.CommandText = "CREATE TABLE tblTempOldNewDate(Oldestdate datetime,Newestdate datetime)"
                    cmdOleDbTemp.ExecuteNonQuery()
                Catch ex As Exception

                End Try


            Catch
            Finally
                ' Runs whether or not the DDL steps succeeded, so the temp file is released before
                ' the main database is opened.
                cnnTemp.Close()

            End Try

            cn.ConnectionString = strcnn
            cn.Open()
            ' The catalog works on the main database, so the tables appended below are created
            ' there as links.
            cat.ActiveConnection = cn

            Try
                ' Each link gets a fresh Table object. ParentCatalog must be set before the Jet
                ' provider properties can be assigned.
                tbl = New ADOX.Table
                tbl.Name = "UserDetailedLogTemp"
                tbl.ParentCatalog = cat
                tbl.Properties("Jet OLEDB:Remote Table Name").Value = "UserDetailedLogTemp"
                ' The link points at the temp file derived from dbn, e.g. D:\db\main.mdb gives
                ' D:\db\main-temp.mdb.
                tbl.Properties("Jet OLEDB:Link Datasource").Value = IO.Path.ChangeExtension(dbn, Nothing) & "-temp.mdb"
                tbl.Properties("Jet OLEDB:Link Provider String").Value = "MS Access;"
                ' With Create Link set, Append makes a linked table in the main database rather
                ' than a local one.
                tbl.Properties("Jet OLEDB:Create Link").Value = True
                Try
                    ' Drops any earlier link of the same name so Append does not fail on a
                    ' duplicate; a missing table just raises an error that is ignored.
                    cat.Tables.Delete(tbl.Name)
                Catch
                End Try
                ' A failure here is swallowed, so the SamplingInterval link is still attempted.
                cat.Tables.Append(tbl)
            Catch
            End Try
            Try
                tbl = New ADOX.Table
                tbl.Name = "SamplingInterval"
                tbl.ParentCatalog = cat
                tbl.Properties("Jet OLEDB:Remote Table Name").Value = "SamplingInterval"
                tbl.Properties("Jet OLEDB:Link Datasource").Value = IO.Path.ChangeExtension(dbn, Nothing) & "-temp.mdb"
                tbl.Properties("Jet OLEDB:Link Provider String").Value = "MS Access;"
                tbl.Properties("Jet OLEDB:Create Link").Value = True
                Try
                    cat.Tables.Delete(tbl.Name)
                Catch
                End Try
                cat.Tables.Append(tbl)
            Catch
            End Try
            ' The catalog reference is dropped before its connection is closed.
            cat = Nothing
            cn.Close()
            cn = Nothing
        Catch ex As Exception
            ' Reached only for errors outside the inner Try blocks, such as the main database
            ' failing to open.
            Return ex.Message
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Returns False if any step outside the per-statement Try blocks throws, most notably
    ''' Catalog.Create when the temp file already exists. In that case no tables are created. True
    ''' means the file was created and opened, even if single CREATE statements failed.
    ''' </summary>
    Public Function CreateTempDatabase(ByVal dbn As String) As Boolean

        Try

            Dim strDBTemp As String
            Dim cnnOleDbTemp As System.Data.OleDb.OleDbConnection
            Dim cmdOleDbTemp As System.Data.OleDb.OleDbCommand
            strDBTemp = IO.Path.ChangeExtension(dbn, Nothing) & "-temp.mdb"
            Dim Temp_catalog As New ADOX.Catalog
            Temp_catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                    "Data Source=" & strDBTemp & ";" & _
                                    "Jet OLEDB:Engine Type=5")
            ' Closes the catalog's own connection so the new file is not held open while the OleDb
            ' connection below reopens it.
            Temp_catalog.ActiveConnection.Close()

            Dim CnString As String
            CnString = "Provider=Microsoft.Jet.OLEDB.4.0;"

            ' No engine type is needed here, since the file now exists and is only being opened.
            CnString += "Data Source = " + strDBTemp

            cnnOleDbTemp = New System.Data.OleDb.OleDbConnection(CnString)
            cnnOleDbTemp.Open()
            cmdOleDbTemp = New System.Data.OleDb.OleDbCommand

            cmdOleDbTemp.Connection = cnnOleDbTemp
            Try
                ' Already includes ProjectID, so the ALTER in CreateLinkUserDetailedLogTemp fails
                ' harmlessly against a file made here.
                cmdOleDbTemp.CommandText = "CREATE TABLE UserDetailedLogTemp (ServerName LONG, UserName LONG, UserHost LONG, AppName LONG, DateField date, LingerValue INTEGER, Licenses INTEGER, ID INTEGER, ProjectID INTEGER)"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE SamplingInterval (SamplingInterval INTEGER)"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                ' Must follow the CREATE TABLE above, since it indexes that table's columns.
                cmdOleDbTemp.CommandText = "CREATE INDEX [IX_UserDetailedLogTemp] ON [UserDetailedLogTemp] ([ServerName] ASC,[AppName] ASC,[DateField] ASC,[Licenses] ASC,[LingerValue] ASC,[UserHost] ASC,[UserName] ASC)"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempAppName(AppName nvarchar(100),Description nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempServerName(ServerName nvarchar(100),Description nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempFeatureGroups(AppGroupName nvarchar(100),AppName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempServerGroups(ServerGroupName nvarchar(100),ServerName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempFeatureServer(AppName nvarchar(100),ServerName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempDetailedLog(AppName nvarchar(100),ServerName nvarchar(100),UserName nvarchar(100),HostName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempUserName(UserName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempHostName(HostDesc nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempGroupName(UserName nvarchar(100),GroupId int,UserDescription nvarchar(100),GroupName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempHostGroupName(HostName nvarchar(100),HostGroupId int,HostDescription nvarchar(100),HostGroupName nvarchar(100))"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                cmdOleDbTemp.CommandText = "CREATE TABLE tblTempOldNewDate(Oldestdate datetime,Newestdate datetime)"
                cmdOleDbTemp.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            ' Reached only if no unguarded step threw; all the DDL errors were already absorbed.
            cnnOleDbTemp.Close()
        Catch
            Return False
        End Try
        Return True
    End Function

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        Dim intLstIndex As Integer
        ' With an empty list the bounds are 0 To -1, so the loop does not run.
        For intLstIndex = 0 To CheckedListBoxApplications.Items.Count - 1
            CheckedListBoxApplications.SetItemChecked(intLstIndex, True)
        Next
    End Sub

    Private Sub DeseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeseToolStripMenuItem.Click
        Dim intLstIndex As Integer
        ' Same bounds as the select-all loop; each item is unchecked.
        For intLstIndex = 0 To CheckedListBoxApplications.Items.Count - 1
            CheckedListBoxApplications.SetItemChecked(intLstIndex, False)
        Next
    End Sub

    Private Sub TextBoxMain_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxMain.TextChanged
        Dim appRegKey As String
        ' Writing under HKEY_LOCAL_MACHINE needs write access to this key; without it SetValue
        ' throws, and the settings are then not saved.
        appRegKey = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
        Try
            ' DBType is always written as "MSAccess" together with the current path text, so each
            ' keystroke overwrites both values.
            My.Computer.Registry.SetValue(appRegKey, "DBType", "MSAccess")
            My.Computer.Registry.SetValue(appRegKey, "MDBDBA", TextBoxMain.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Wired only to rbtnDBSQL, whose CheckedChanged fires both when it is checked and when it is
    ''' unchecked. rbtnDBAccess is tested first, so it decides the state if both are checked; if
    ''' neither is checked, both group boxes keep their current state.
    ''' </summary>
    Private Sub rbtnDBSQL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnDBSQL.CheckedChanged
        If rbtnDBAccess.Checked = True Then
            grpBoxSQL.Enabled = False
            grpBoxAccess.Enabled = True
        ElseIf rbtnDBSQL.Checked = True Then
            grpBoxSQL.Enabled = True
            grpBoxAccess.Enabled = False
        End If
    End Sub


End Class
