' Lets the user pick where the service keeps its data: an Access file, or a SQL Server database
' reached with Windows or SQL login. The choice is written through clsServiceConfigurator, and the
' resulting config file is copied to sibling executables. The connection can then be tested.
' Whether a configuration has been saved is held twice: in blnConfigure and in a "Configure" value
' under a current-user registry key. Any change to the data source (path edit, browse, server list
' refresh or drop-down) sets both to false, Configure sets both to true, and Test Connection
' refuses until either is true. Cancel and FormClosing combine those flags with blnTestDBCon to
' choose which exit prompt to show.
Imports System.IO
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Xml

Public Class frmServiceConfigurator
    ''' <summary>
    ''' Shared helper whose ReadConfigValue fills the str* fields that the handlers copy into the
    ''' controls, so each handler calls ReadConfigValue before reading those fields.
    ''' </summary>
    Dim objServiceConfigurator As New clsServiceConfigurator
    Dim iProcPriority As Integer
    ''' <summary>
    ''' Both SMO objects are replaced on every ConnectDatabase call; ListDatabasesInServer
    ''' enumerates whatever m_Server currently holds.
    ''' </summary>
    Dim m_ServerConnection As New Microsoft.SqlServer.Management.Common.ServerConnection
    Dim m_Server As New Microsoft.SqlServer.Management.Smo.Server

    ''' <summary>
    ''' In-memory copy of the registry "Configure" flag: true only after a successful Configure or
    ''' Test Connection, reset to false by any data-source change.
    ''' </summary>
    Dim blnConfigure As Boolean = False
    ''' <summary>
    ''' Text of the registry "Configure" value, re-read at the start of each check and first reset
    ''' to empty, so a missing key or value counts as not "true".
    ''' </summary>
    Dim strConfiguredOrNot As String = String.Empty
    ''' <summary>
    ''' Set together with blnTestDBCon after a successful connection test; btntestService_Click
    ''' reads it.
    ''' </summary>
    Dim blnStartService As Boolean = False
    ''' <summary>
    ''' Connection string last read from this tool's config file for a connection test.
    ''' </summary>
    Dim _connectionString As String = String.Empty
    ''' <summary>
    ''' True once a connection test has succeeded in this session; it decides which exit prompt
    ''' Cancel and FormClosing show.
    ''' </summary>
    Dim blnTestDBCon As Boolean = False
    Dim blnTestServiceConnection As Boolean = False


    ''' <summary>
    ''' Restores the form from the saved configuration: ReadDefaultConnectionString returns the name
    ''' of the stored connection entry, and that name selects the radio buttons and which saved
    ''' fields fill the controls.
    ''' </summary>
    Private Sub frmServiceConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim strDbType As String = String.Empty
        strDbType = objServiceConfigurator.ReadDefaultConnectionString()

        ' Setting Checked raises the radio's CheckedChanged handler when the value changes, and
        ' that handler loads the server and database fields; Windows login is the starting state
        ' before the branches below override it.
        rdbWindows.Checked = True

        ' Access entry. Checking rdbMsAccess runs its handler, which puts strAccessPath into
        ' txtDBName; that text is then kept only if it names an existing file, otherwise the
        ' default path is used.
        If strDbType = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            ' Default Access file location under the machine's Program Files folder, used when no
            ' valid saved path exists.
            Dim dbPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\FENROTOR World\FENROTOR FlexReport\FENROTORFlexReport.NET.mdb"
            rdbMsAccess.Checked = True
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Dim str_ExistingDBPath As String = Me.txtDBName.Text
            If Not String.IsNullOrEmpty(str_ExistingDBPath) Then
                If System.IO.File.Exists(str_ExistingDBPath) Then
                    Me.txtDBName.Text = str_ExistingDBPath
                Else
                    str_ExistingDBPath = dbPath
                End If
            Else
                str_ExistingDBPath = dbPath
            End If
            Me.txtDBName.Text = str_ExistingDBPath
        ElseIf strDbType = "ConnectionStringServer" Then
            Me.RdbSQLServer.Checked = True
            Me.rdbSQL.Checked = True
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            Me.txtUserID.Text = objServiceConfigurator.strSqlUserId
            Me.txtPswd.Text = objServiceConfigurator.strSqlPassword
        ElseIf strDbType = "Connectionstring" Then

            Me.RdbSQLServer.Checked = True
            Me.rdbWindows.Checked = True

            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase

        End If

        ' Strips surrounding double quotes from the path; for example a saved value
        ' "C:\data\x.mdb" wrapped in quotes becomes C:\data\x.mdb. Only leading and trailing
        ' quotes are removed.
        Me.txtDBName.Text = Me.txtDBName.Text.Trim(Chr(34))
    End Sub


    ''' <summary>
    ''' Branches on rdbWindows rather than its own state. Windows login disables and clears the
    ''' credential boxes and loads the Windows-login server and database. Otherwise it enables the
    ''' boxes and loads the SQL-login server, database, user and password. txtDBName is cleared in
    ''' both cases because an Access path does not apply to SQL Server.
    ''' </summary>
    Private Sub rdbSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbSQL.CheckedChanged
        If Me.rdbWindows.Checked.Equals(True) Then
            Me.txtUserID.Enabled = False
            Me.txtPswd.Enabled = False
            ' ReadConfigValue receives the current path text before the box is cleared on the next
            ' lines.
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Me.txtUserID.Text = String.Empty
            Me.txtPswd.Text = String.Empty
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase
        Else
            Me.txtUserID.Enabled = True
            Me.txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            Me.txtUserID.Text = objServiceConfigurator.strSqlUserId
            Me.txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If
    End Sub

    ''' <summary>
    ''' Same logic as rdbSQL_CheckedChanged, so toggling either login radio leaves the controls in
    ''' the same state for a given rdbWindows value.
    ''' </summary>
    Private Sub rdbWindows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbWindows.CheckedChanged

        If Me.rdbWindows.Checked.Equals(True) Then
            Me.txtUserID.Enabled = False
            Me.txtPswd.Enabled = False
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)

            Me.txtUserID.Text = String.Empty
            Me.txtPswd.Text = String.Empty
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase
        Else
            Me.txtUserID.Enabled = True
            Me.txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Me.txtDBName.Text = String.Empty

            Me.cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            Me.txtUserID.Text = objServiceConfigurator.strSqlUserId
            Me.txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If

    End Sub

    ''' <summary>
    ''' The group toggling runs on every change of this radio, uncheck included. The two If blocks
    ''' run in sequence: with Windows login selected, the second block overwrites the SQL-login
    ''' values set by the first and disables the credential boxes again.
    ''' </summary>
    Private Sub RdbSQLServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdbSQLServer.CheckedChanged

        GrpAccess.Enabled = False
        GrpSql.Enabled = True
        Me.txtDBName.Text = String.Empty

        If RdbSQLServer.Checked Then
            Me.txtUserID.Enabled = True
            Me.txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            Me.txtUserID.Text = objServiceConfigurator.strSqlUserId
            Me.txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If

        If Me.rdbWindows.Checked Then
            Me.txtUserID.Enabled = False
            Me.txtPswd.Enabled = False
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
            Me.txtUserID.Text = String.Empty
            Me.txtPswd.Text = String.Empty
            Me.txtDBName.Text = String.Empty
            Me.cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            Me.CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase

        End If
    End Sub

    ''' <summary>
    ''' Switches the form to Access mode: enables the file group, loads the saved Access path and
    ''' clears all SQL fields. Setting txtDBName also raises txtDBName_TextChanged, which marks the
    ''' configuration unsaved.
    ''' </summary>
    Private Sub rdbMsAccess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbMsAccess.CheckedChanged
        GrpAccess.Enabled = True
        GrpSql.Enabled = False
        objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
        Me.txtDBName.Text = objServiceConfigurator.strAccessPath
        Me.cmbDataServer.Text = String.Empty
        Me.CmbDBName.Text = String.Empty
        Me.txtUserID.Text = String.Empty
        Me.txtPswd.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Clears the database list when the server changes so databases of the previous server are not
    ''' offered; CmbDBName_DropDown fills it again by connecting.
    ''' </summary>
    Private Sub cmbDataServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDataServer.SelectedIndexChanged
        Me.CmbDBName.Items.Clear()

    End Sub

    ''' <summary>
    ''' Lets the user choose an .mdb or .accdb file. The chosen path goes into txtDBName, and the
    ''' configuration is marked unsaved even if the dialog is cancelled.
    ''' </summary>
    Private Sub Btn_BrowseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_BrowseFile.Click
        Cursor.Current = Cursors.WaitCursor

        OpenFileDialog1.Filter = "mdb Files(*.mdb)|*.mdb|accdb Files(*.accdb)|*.accdb"
        ' Allowing a file name that does not exist yet lets the user type a new path in the
        ' dialog.
        OpenFileDialog1.CheckFileExists = False
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Database selection"

        Try
            'Check here if the db property has a db path
            'If yes, open the dialog in the folder of that path
            If txtDBName.Text.Contains(".mdb") Or txtDBName.Text.Contains(".accdb") Then
                ' Opens the dialog in the folder of the current path when it looks like an Access
                ' file, otherwise in the folder of the running executable.
                Dim pathFromTextBox As String = System.IO.Path.GetDirectoryName(txtDBName.Text)
                OpenFileDialog1.InitialDirectory = pathFromTextBox
            Else
                OpenFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            End If

            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.txtDBName.Text = OpenFileDialog1.FileName
            End If

            ' Any browse marks the configuration unsaved in memory and in the registry, so Test
            ' Connection requires Configure again.
            blnConfigure = False
            Try
                Registry.CurrentUser.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").SetValue("Configure", "false")

            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Every edit to the path, typed or set by code, marks the configuration unsaved in memory and
    ''' in the registry.
    ''' </summary>
    Private Sub txtDBName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDBName.TextChanged

        blnConfigure = False

        blnConfigure = False
        Try
            Registry.CurrentUser.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").SetValue("Configure", "false")

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates SQL Server instances visible on the network (the False argument means not only
    ''' local ones) into cmbDataServer, using the "Name" column of the returned table. Binding a new
    ''' DataSource replaces the previous list. A refresh also marks the configuration unsaved.
    ''' </summary>
    Private Sub btnRefreshServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshServer.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim searchServers As DataTable = Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(False)
            cmbDataServer.DataSource = searchServers
            cmbDataServer.DisplayMember = "Name"
            cmbDataServer.ValueMember = "Name"

            blnConfigure = False
            Try
                Registry.CurrentUser.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").SetValue("Configure", "false")

            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adjusts the password before connecting. Text with an apostrophe and no brace is wrapped, so
    ''' ab'c becomes {ab'c}. Text with a brace but no apostrophe has its outer braces trimmed. After
    ''' ConnectToServer the braces are trimmed again, so the box shows the plain password. Trim
    ''' removes braces only at the ends.
    ''' </summary>
    Private Sub btnConnectServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnectServer.Click

        If Me.txtPswd.Text.Contains("'") AndAlso Not Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = "{" + Me.txtPswd.Text + "}"
        ElseIf Not Me.txtPswd.Text.Contains("'") AndAlso Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("{"c)
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("}"c)
        End If

        ConnectToServer()

        If Me.txtPswd.Text.Contains("}") OrElse Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("{"c)
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("}"c)
        End If



    End Sub

    ''' <summary>
    ''' Connects to the server named in cmbDataServer and, if ConnectDatabase returns no error text,
    ''' fills the database list. Errors from either step are shown, and the cursor is restored on
    ''' every path.
    ''' </summary>
    Private Sub ConnectToServer()
        Me.Cursor = Cursors.WaitCursor
        Try
            If Not String.IsNullOrEmpty(cmbDataServer.Text) Then
                Dim strerr As String = ConnectDatabase()
                If String.IsNullOrEmpty(strerr) Then
                    ListDatabasesInServer()
                Else
                    MessageBox.Show(Me, strerr, "SQL Authetication", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            Else
                Me.Cursor = Cursors.Default
                MessageBox.Show(Me, "Please select a server first", "Server not selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "SQL Authetication", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds the SMO connection for the selected server: LoginSecure True uses the current Windows
    ''' account, False uses the user and password boxes. It returns "No server selected" only for an
    ''' empty server name and an empty string otherwise, including when building the objects throws.
    ''' SMO opens the connection lazily, so a login failure surfaces when ListDatabasesInServer
    ''' enumerates Databases.
    ''' </summary>
    Private Function ConnectDatabase() As String
        Dim strerr As String = String.Empty

        If Me.cmbDataServer.Text <> String.Empty Then
            Try
                m_ServerConnection = New Microsoft.SqlServer.Management.Common.ServerConnection(Me.cmbDataServer.Text)
                If Me.rdbWindows.Checked Then
                    m_ServerConnection.LoginSecure = True
                    m_Server = New Microsoft.SqlServer.Management.Smo.Server(m_ServerConnection)
                Else
                    m_ServerConnection.LoginSecure = False
                    m_ServerConnection.Login = Me.txtUserID.Text
                    m_ServerConnection.Password = Me.txtPswd.Text
                    m_Server = New Microsoft.SqlServer.Management.Smo.Server(m_ServerConnection)
                    strerr = String.Empty
                End If
            Catch ex As Exception

            End Try
        Else
            strerr = "No server selected"
        End If
        Return strerr
    End Function


    ''' <summary>
    ''' Fills CmbDBName with the server's user databases, skipping system databases such as master,
    ''' and selects the first one. With no user databases, SelectedIndex = 0 throws, and
    ''' ConnectToServer's Catch shows that message.
    ''' </summary>
    Public Sub ListDatabasesInServer()
        Me.CmbDBName.Items.Clear()

        For Each myDatabase As Microsoft.SqlServer.Management.Smo.Database In m_Server.Databases
            ' Collect all databases in the current instance of SQL Server
            If Not (myDatabase.IsSystemObject) Then
                Me.CmbDBName.Items.Add(myDatabase.Name)
            End If
        Next
        Me.CmbDBName.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Treats a path as local when its URI host is this machine's name, or when it has no host and
    ''' DriveInfo reports a fixed drive. For example, C:\data\x.mdb on a hard disk gives true; a
    ''' mapped Z:\x.mdb is a network drive and gives false. A relative path makes the Uri
    ''' constructor throw, which reaches the caller.
    ''' </summary>
    Public Shared Function IsLocalDrive(ByVal strPath As String) As Boolean
        ' Check for a local drive
        Dim u As New System.Uri(strPath)
        ' A UNC path such as \\thismachine\share\x.mdb has a host equal to this machine's name, so
        ' it counts as local.
        If String.Equals(u.Host, System.Net.Dns.GetHostName, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        If String.IsNullOrEmpty(u.Host) Then
            Try
                ' Any exception from DriveInfo is swallowed and leads to the final False.
                Dim di As New IO.DriveInfo(strPath)
                If di.DriveType = IO.DriveType.Fixed Then Return True
            Catch ex As Exception

            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' A path counts as network when its URI has a host: \\srv\share\x.mdb gives true,
    ''' C:\data\x.mdb gives false. Mapped drive letters have no host, so they are not detected here.
    ''' </summary>
    Public Shared Function IsUNCDrive(ByVal strPath As String) As Boolean
        ' Check for a network directory
        Dim u As New System.Uri(strPath)
        If Not String.IsNullOrEmpty(u.Host) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Check fixed (hard disk) drives
    ''' </summary>
    ''' <param name="strPath">Path</param>
    ''' <returns>If the path is on a fixed drive, true, else false.</returns>
    Public Shared Function IsFixedDrive(ByVal strPath As String) As Boolean
        ' An invalid path or drive name makes DriveInfo throw; the exception is swallowed and the
        ' result is False.
        Try
            Dim di As New IO.DriveInfo(strPath)
            If di.DriveType = IO.DriveType.Fixed Then Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Saves the chosen data source through clsServiceConfigurator, copies the resulting config
    ''' file to three other executables, and marks the configuration saved in memory and in the
    ''' registry. The password brace handling matches btnConnectServer_Click.
    ''' </summary>
    Private Sub btnConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigure.Click

        Dim Connstr_ConfigFile As String = String.Empty

        If Me.txtPswd.Text.Contains("'") AndAlso Not Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = "{" + Me.txtPswd.Text + "}"
        ElseIf Not Me.txtPswd.Text.Contains("'") AndAlso Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("{"c)
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("}"c)
        End If

        Try
            ' Reloads the current values before UpdateInstance or UpdateInstancemdb writes new
            ' ones; a failure is only shown, and saving continues.
            objServiceConfigurator.ReadConfigValue(Me.txtDBName.Text)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        ' GrpSql.Enabled, set by the radio handlers, decides between SQL Server and Access. For
        ' SQL Server, the login radio decides whether "SQL" or "Windows" is passed as the login
        ' type.
        If Me.GrpSql.Enabled Then
            If Me.rdbSQL.Checked Then
                objServiceConfigurator.UpdateInstance(Me.txtUserID.Text, Me.txtPswd.Text, Me.cmbDataServer.Text, Me.CmbDBName.Text, String.Empty, "SQL")
            Else
                objServiceConfigurator.UpdateInstance(Me.txtUserID.Text, Me.txtPswd.Text, Me.cmbDataServer.Text, Me.CmbDBName.Text, String.Empty, "Windows")
            End If
        ElseIf Me.txtDBName.Text <> String.Empty Then
            Try
                If Not (IsLocalDrive(Me.txtDBName.Text)) AndAlso Not (IsUNCDrive(Me.txtDBName.Text)) Then
                    MessageBox.Show("The database location appears to be on a mapped network drive. Either use a local drive or a UNC path.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                ElseIf Not (IsLocalDrive(Me.txtDBName.Text)) AndAlso IsUNCDrive(Me.txtDBName.Text) Then
                    If MessageBox.Show(Me, "The database location is not on a fixed local drive and might not be reached by the service. Do you want to proceed?", "FENROTOR FlexReport", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End Try
            Try
                ' A failure here is reported and ends Configure: nothing was saved to copy or flag.
                objServiceConfigurator.UpdateInstancemdb(Me.txtDBName.Text, String.Empty)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End Try
        Else
            MessageBox.Show(Me, "Select Access Database", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The first argument is this tool's own config file, just updated. The three copies
        ' overwrite the targets so the other executables use the same connection strings. They run
        ' for both SQL Server and Access. A copy failure is not caught here, so the saved flags
        ' below stay unset.
        My.Computer.FileSystem.CopyFile(System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", System.AppDomain.CurrentDomain.BaseDirectory & "FENROTORFlexReport.exe.config", True)
        My.Computer.FileSystem.CopyFile(System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", System.AppDomain.CurrentDomain.BaseDirectory & "Group Administrator.exe.config", True)
        My.Computer.FileSystem.CopyFile(System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", System.AppDomain.CurrentDomain.BaseDirectory & "WildcardProcessing.exe.config", True)

        blnConfigure = True

        Try
            ' The registry flag lets a later run of this form, or the Test Connection check, see
            ' that a configuration was saved.
            Registry.CurrentUser.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").SetValue("Configure", "true")

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        MessageBox.Show(Me, "Configured Successfully.", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Removes the braces added for saving so the box shows the password as typed.
        If Me.txtPswd.Text.Contains("}") OrElse Me.txtPswd.Text.Contains("{") Then
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("{"c)
            Me.txtPswd.Text = Me.txtPswd.Text.Trim("}"c)
        End If

    End Sub

    ''' <summary>
    ''' Tests the saved connection string, not the values on screen. It reads the entry for the
    ''' selected mode from this tool's config file and opens and closes a connection. On success, it
    ''' sets blnConfigure, blnStartService and blnTestDBCon.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click

        strConfiguredOrNot = String.Empty
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(key) Then
            Try
                ' When the key or value is missing, GetValue or ToString throws; the empty Catch
                ' leaves strConfiguredOrNot empty, which counts as not configured.
                strConfiguredOrNot = key.GetValue("Configure").ToString()
            Catch exc As Exception
            End Try
        End If

        ' Either flag is enough here: a configuration saved in an earlier run (registry "true")
        ' allows testing without pressing Configure again.
        If blnConfigure = True Or strConfiguredOrNot = "true" Then

            ' Entry names are matched exactly by the XPath below. SQL login reads
            ' "ConnectionStringServer", Access reads the settings-named entry, and Windows login
            ' reads "Connectionstring". The case of these names must match the config file.
            If Me.RdbSQLServer.Checked = True And Me.rdbSQL.Checked = True Then
                Me.txtDBName.Text = String.Empty
                Try
                    Dim doc As New XmlDocument()
                    doc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    ' When no matching add element exists, node is Nothing, and the attribute
                    ' access throws; the Catch shows that message.
                    Dim node As XmlNode = doc.SelectSingleNode("configuration//connectionStrings//add[@name='ConnectionStringServer']")
                    _connectionString = node.Attributes("connectionString").Value

                    Dim _objConnection As SqlConnection = New SqlConnection(_connectionString)
                    ' Opening and closing proves the server is reachable and the credentials are
                    ' accepted; no query is run.
                    _objConnection.Open()
                    _objConnection.Close()
                    MessageBox.Show(Me, "Database Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try

            ElseIf Me.rdbMsAccess.Checked Then
                Try
                    Dim doc As New XmlDocument()
                    doc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    Dim node As XmlNode = doc.SelectSingleNode("configuration//connectionStrings//add[@name='FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString']")
                    _connectionString = node.Attributes("connectionString").Value

                    Dim _objConnection As OleDbConnection = New OleDbConnection(_connectionString)
                    _objConnection.Open()
                    _objConnection.Close()
                    MessageBox.Show(Me, "Database Connection Succeeded.", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try

            ElseIf Me.RdbSQLServer.Checked = True And Me.rdbMsAccess.Checked = False Then
                Me.txtDBName.Text = String.Empty
                Try
                    Dim doc As New XmlDocument()
                    doc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    Dim node As XmlNode = doc.SelectSingleNode("configuration//connectionStrings//add[@name='Connectionstring']")
                    _connectionString = node.Attributes("connectionString").Value

                    Dim _objConnection As SqlConnection = New SqlConnection(_connectionString)
                    _objConnection.Open()
                    _objConnection.Close()
                    MessageBox.Show(Me, "Database Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End If

        Else
            MessageBox.Show(Me, "Press Configure first", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Checks that the Windows service is running. It needs both the in-memory and the registry
    ''' flag (And, unlike Test Connection's Or), then blnStartService and blnTestDBCon. Only the
    ''' Running status shows a message; other statuses show nothing, and an exception from the
    ''' status query shows a fixed message.
    ''' </summary>
    Private Sub btntestService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        strConfiguredOrNot = String.Empty
        Dim sc As New ServiceController()

        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(key) Then
            Try
                strConfiguredOrNot = key.GetValue("Configure").ToString()
            Catch exc As Exception
            End Try
        End If

        blnTestServiceConnection = True

        If blnConfigure = True And strConfiguredOrNot = "true" Then
            If blnStartService = True Then
                If blnTestDBCon = True Then
                    Try
                        sc.ServiceName = "FENROTOR FlexReport Core Service"

                        If sc.Status = ServiceProcess.ServiceControllerStatus.Running Then
                            MessageBox.Show(Me, "Service Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show(Me, "Please start the Service before testing. The remote name could not be resolved: 'localHost'", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                Else
                    MessageBox.Show(Me, "Please test the connection before start the service engine ", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show(Me, "Please start the service before testing the connection", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Else
            MessageBox.Show(Me, "Press Configure first", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Chooses the exit prompt from blnConfigure, the registry flag and blnTestDBCon. Configured
    ''' and tested closes without asking; any other combination asks first. For example, a
    ''' configuration saved in an earlier run (registry "true", blnConfigure False) and tested now
    ''' matches the "without Configure" branch, because blnConfigure is False.
    ''' </summary>
    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click

        strConfiguredOrNot = String.Empty
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(key) Then
            Try
                strConfiguredOrNot = key.GetValue("Configure").ToString()
            Catch exc As Exception
            End Try
        End If

        ' Fresh state, for example registry "false" or missing and no test in this session: asks
        ' about leaving without either step.
        If Not blnConfigure And strConfiguredOrNot <> "true" And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Configure and Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf blnConfigure = True And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf (blnConfigure = False Or strConfiguredOrNot = "false") And blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Configure?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon Then
            Me.Dispose()
        Else
            If MessageBox.Show("Do you want to Exit?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same decision table as btn_Cancel_Click; answering No sets e.Cancel so the form stays open,
    ''' and Yes disposes it.
    ''' </summary>
    Private Sub frmServiceConfigurator_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        strConfiguredOrNot = String.Empty
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(key) Then
            Try
                strConfiguredOrNot = key.GetValue("Configure").ToString()
            Catch exc As Exception
            End Try
        End If

        If Not blnConfigure And strConfiguredOrNot <> "true" And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Configure and Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf blnConfigure = True And Not blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf (blnConfigure = False Or strConfiguredOrNot = "false") And blnTestDBCon Then
            If MessageBox.Show("Do you want to Exit without Configure?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon Then
            Me.Dispose()
        Else
            If MessageBox.Show("Do you want to Exit?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If

        End If

    End Sub

    Private Sub ToolTip1_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup

    End Sub

    ''' <summary>
    ''' Re-enumerates network SQL Server instances each time the list opens, which can take several
    ''' seconds. Rebinding can change the selection and raise SelectedIndexChanged, which clears the
    ''' database list. The configuration is marked unsaved even if the same server is picked again.
    ''' </summary>
    Private Sub cmbDataServer_DropDown(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmbDataServer.DropDown
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim searchServers As DataTable = Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(False)
            cmbDataServer.DataSource = searchServers
            cmbDataServer.DisplayMember = "Name"
            cmbDataServer.ValueMember = "Name"

            blnConfigure = False
            Try
                Registry.CurrentUser.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").SetValue("Configure", "false")

            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Connects and lists databases each time the list opens, so it reflects the current server and
    ''' login. It uses the password box as it stands, without the brace wrapping that
    ''' btnConnectServer_Click applies.
    ''' </summary>
    Private Sub CmbDBName_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles CmbDBName.DropDown
        ConnectToServer()
    End Sub


End Class
