Imports System.Data.SqlClient
Imports System.Xml
Imports TestSupport

''' <summary>
''' The program's files in a temp folder, run in an AppDomain based there, and the SQL Server
''' stand-in (started when a test first needs it).
''' </summary>
Public Class ConfiguratorFolder
    Implements IDisposable

    ''' <summary>
    ''' The domain below takes this folder as its base, so the exe, its .exe.config and every
    ''' assembly the window loads must be listed here to be found.
    ''' </summary>
    Public ReadOnly Program As New ProgramFolder("FENROTOR FlexReport Config.exe", "FENROTOR FlexReport Config.exe.config",
        "DevComponents.DotNetBar2.dll", "Microsoft.SqlServer.Smo.dll", "System.Resources.Extensions.dll", "System.Memory.dll",
        "System.Buffers.dll", "System.Runtime.CompilerServices.Unsafe.dll", "System.Numerics.Vectors.dll")
    Private ReadOnly domain As AppDomain
    ''' <summary>
    ''' Stays Nothing until Sql is first read, so tests that never need SQL Server start none and
    ''' Dispose has none to end.
    ''' </summary>
    Private standIn As SqlServerStandIn

    Public Sub New()
        ' The trailing separator keeps assembly probing inside Program.Folder, and
        ' ConfigurationFile gives the domain the same .exe.config that the form reads and
        ' rewrites.
        Dim setup As New AppDomainSetup With {
            .ApplicationBase = Program.Folder & Path.DirectorySeparatorChar,
            .ConfigurationFile = ConfigFile("FENROTOR FlexReport Config")}
        domain = AppDomain.CreateDomain("FENROTOR FlexReport Config", Nothing, setup)
    End Sub

    Public ReadOnly Property Sql As SqlServerStandIn
        Get
            If standIn Is Nothing Then standIn = New SqlServerStandIn()
            Return standIn
        End Get
    End Property

    ''' <summary>
    ''' Me.Program is needed because the parameter program hides the field in case-insensitive VB;
    ''' "Group Administrator" gives Group Administrator.exe.config in that folder.
    ''' </summary>
    Public Function ConfigFile(ByVal program As String) As String
        Return Path.Combine(Me.Program.Folder, program & ".exe.config")
    End Function

    ''' <summary>Starts the window, as its exe does.</summary>
    Public Function StartForm() As FormDriver
        ' FormDriver inherits MarshalByRefObject, so this builds it inside the domain and returns
        ' a proxy; every call on d then runs the form there.
        Dim d = CType(domain.CreateInstanceFromAndUnwrap(GetType(FormDriver).Assembly.Location, GetType(FormDriver).FullName), FormDriver)
        d.Start()
        Return d
    End Function

    ''' <summary>The connection string saved under name, and the defaultDatabase.</summary>
    Public Function Saved(ByVal name As String) As String()
        Dim doc As New XmlDocument()
        doc.Load(ConfigFile("FENROTOR FlexReport Config"))
        ' The file is loaded afresh, so this shows what was saved to disk; a missing entry makes
        ' .Value fail on Nothing instead of giving a mismatch.
        Return {doc.SelectSingleNode("configuration/connectionStrings/add[@name='" & name & "']/@connectionString").Value,
                doc.SelectSingleNode("configuration/dataConfiguration/@defaultDatabase").Value}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The domain goes first, so the form running in it is gone before Program releases the
        ' folder.
        AppDomain.Unload(domain)
        If standIn IsNot Nothing Then standIn.Dispose()
        Program.Dispose()
    End Sub
End Class

''' <summary>
''' xUnit passes one ConfiguratorFolder to every test of this class, so the config file, registry
''' flag and server carry over between tests; each test that reads values back writes them first.
''' </summary>
Public Class ServiceConfiguratorTests
    Implements IClassFixture(Of ConfiguratorFolder)

    Private ReadOnly f As ConfiguratorFolder

    Public Sub New(ByVal folder As ConfiguratorFolder)
        f = folder
    End Sub

    ''' <summary>
    ''' The radio buttons are set before the text, because switching type reloads the saved fields
    ''' and would overwrite text entered earlier.
    ''' </summary>
    Private Sub EnterSqlLogin(ByVal d As FormDriver, ByVal server As String, ByVal database As String)
        d.SetValue("RdbSQLServer", "Checked", True)
        d.SetValue("rdbSQL", "Checked", True)
        d.SetValue("cmbDataServer", "Text", server)
        d.SetValue("CmbDBName", "Text", database)
        d.SetValue("txtUserID", "Text", "sa")
        d.SetValue("txtPswd", "Text", "sa")
    End Sub

    <Fact>
    Public Sub ConfigureWithSqlLoginWritesItsConfigAndTheSiblingsThatAnImporterRunsOn()
        Dim d = f.StartForm()
        EnterSqlLogin(d, f.Sql.Server, "FlexReport")
        Assert.Equal({"Configured Successfully."}, d.Click("btnConfigure_Click", "OK"))
        Assert.Equal("true", d.RegistryFlag())
        d.Close()
        ' Nothing follows the last ";", so the form passed an empty extra part, and
        ' defaultDatabase now names the SQL-login entry.
        Assert.Equal({"Data Source=" & f.Sql.Server & ";Initial Catalog=FlexReport;User ID=sa;Password=sa;", "ConnectionStringServer"}, f.Saved("ConnectionStringServer"))
        Dim written = File.ReadAllText(f.ConfigFile("FENROTOR FlexReport Config"))
        ' Each sibling program's config must be an exact copy of the one the form wrote.
        For Each sibling In {"FENROTORFlexReport", "Group Administrator", "WildcardProcessing"}
            Assert.Equal(written, File.ReadAllText(f.ConfigFile(sibling)))
        Next

        ' The importer is copied beside the configs so it connects through the connection just
        ' saved; the two log lines describe one checkout and its release.
        File.Copy(Path.Combine(SqlServerStandIn.Root, "bin", "OBVATIA.exe"), Path.Combine(f.Program.Folder, "OBVATIA.exe"), True)
        Dim log = Path.Combine(f.Program.Folder, "lstc.log")
        File.WriteAllText(log, "[Mon Jan 15 10:00:05 2024] (lstc) LIC: alice 1001@ws01 solver licenses=2 started" & vbLf &
                               "[Mon Jan 15 11:30:00 2024] (lstc) LIC: alice 1001@ws01 solver released" & vbLf)
        Assert.Equal(0, f.Program.Run("OBVATIA.exe", "IMPORT", log))
        Using con As New SqlConnection(f.Sql.ConnectionString())
            con.Open()
            ' The importer stores the user name upper-cased.
            Assert.Equal("ALICE", New SqlCommand("SELECT UserName FROM tblUserDetailedLog", con).ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionSucceedsAndReportsAWrongPasswordAndAServerThatIsNotThere()
        Dim d = f.StartForm()
        EnterSqlLogin(d, f.Sql.Server, "FlexReport")
        d.Click("btnConfigure_Click", "OK")
        Assert.Equal({"Database Connection Succeeded"}, d.Click("btnTestConnection_Click", "OK"))
        d.SetValue("txtPswd", "Text", "wrong")
        d.Click("btnConfigure_Click", "OK")
        Dim refused = d.Click("btnTestConnection_Click", "OK")
        Assert.Single(refused)
        Assert.Contains("Login failed for user 'sa'.", refused(0))
        d.SetValue("txtPswd", "Text", "sa")
        ' FreePort gives a port with no listener, so the connection fails and only the word
        ' "error" is checked in the message.
        d.SetValue("cmbDataServer", "Text", "127.0.0.1," & SqlServerStandIn.FreePort())
        d.Click("btnConfigure_Click", "OK")
        Dim shown = d.Click("btnTestConnection_Click", "OK")
        Assert.Single(shown)
        Assert.Contains("error", shown(0), StringComparison.OrdinalIgnoreCase)
        d.Close()
    End Sub

    <Fact>
    Public Sub LoadDbNamesListsTheUserDatabasesOfTheServer()
        Using con As New SqlConnection(f.Sql.ConnectionString())
            con.Open()
            ' IF NOT EXISTS lets the test run again against a server kept from an earlier run.
            Call New SqlCommand("IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'Archive') CREATE DATABASE Archive", con).ExecuteNonQuery()
        End Using
        Dim d = f.StartForm()
        EnterSqlLogin(d, f.Sql.Server, "")
        Assert.Empty(d.Click("btnConnectServer_Click"))
        ' Archive is listed before FlexReport and, as the first item, becomes the selected text.
        Assert.Equal({"Archive", "FlexReport"}, d.Items("CmbDBName"))
        Assert.Equal("Archive", d.GetValue("CmbDBName", "Text"))
        d.Close()
    End Sub

    <Fact>
    Public Sub LoadSqlServersListsTheStandIn()
        ' Reading Sql starts the server before the window looks for servers.
        Dim unused = f.Sql
        Dim d = f.StartForm()
        ' Whichever stand-in on this machine holds UDP 1434 answers; when its holder has just
        ' ended, the next one takes the port within 5 s.
        Dim names As String() = {}
        ' Up to four refreshes; the first non-empty list ends the loop, and a list still empty
        ' after four fails the assertion below.
        For attempt = 1 To 4
            d.Click("btnRefreshServer_Click")
            names = d.Items("cmbDataServer")
            If names.Length > 0 Then Exit For
        Next
        Assert.Equal({Environment.MachineName}, names)
        d.Close()
    End Sub

    <Fact>
    Public Sub StartAndSwitchingTypesReloadTheSavedFields()
        Dim d = f.StartForm()
        EnterSqlLogin(d, "sqlhost", "SqlDb")
        Assert.Equal({"Configured Successfully."}, d.Click("btnConfigure_Click", "OK"))
        d.SetValue("rdbWindows", "Checked", True)
        d.SetValue("cmbDataServer", "Text", "winhost")
        d.SetValue("CmbDBName", "Text", "WinDb")
        Assert.Equal({"Configured Successfully."}, d.Click("btnConfigure_Click", "OK"))
        d.Close()

        d = f.StartForm()
        ' A new window opens on the last saved type, Windows, with the user box empty and
        ' disabled.
        Assert.Equal({"winhost", "WinDb", "", False}, {d.GetValue("cmbDataServer", "Text"), d.GetValue("CmbDBName", "Text"), d.GetValue("txtUserID", "Text"), d.GetValue("txtUserID", "Enabled")})
        ' Switching back to SQL login fills the fields from the SQL-login entry saved earlier.
        d.SetValue("rdbSQL", "Checked", True)
        Assert.Equal({"sqlhost", "SqlDb", "sa", "sa"}, {d.GetValue("cmbDataServer", "Text"), d.GetValue("CmbDBName", "Text"), d.GetValue("txtUserID", "Text"), d.GetValue("txtPswd", "Text")})
        d.SetValue("rdbMsAccess", "Checked", True)
        Assert.Equal({"", "", False}, {d.GetValue("cmbDataServer", "Text"), d.GetValue("txtUserID", "Text"), d.GetValue("GrpSql", "Enabled")})
        d.Close()
    End Sub

    <Fact>
    Public Sub BrowsedAccessPathIsSavedAndReadBack()
        Dim mdb = Path.Combine(f.Program.Folder, "FlexReport.mdb")
        ' An empty file is enough for the dialog to pick it and for its path to be saved.
        File.WriteAllText(mdb, "")
        Dim d = f.StartForm()
        d.SetValue("rdbMsAccess", "Checked", True)
        ' The file dialog is answered with the path, and its title is the only text seen.
        Assert.Equal({"Database selection"}, d.Click("Btn_BrowseFile_Click", mdb))
        Assert.Equal(mdb, d.GetValue("txtDBName", "Text"))
        Assert.Equal({"Configured Successfully."}, d.Click("btnConfigure_Click", "OK"))
        d.Close()
        Const Access As String = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString"
        Assert.Equal({"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mdb, Access}, f.Saved(Access))

        d = f.StartForm()
        ' The reopened window selects Access, since defaultDatabase now names the Access entry.
        Assert.Equal({mdb, True, False}, {d.GetValue("txtDBName", "Text"), d.GetValue("rdbMsAccess", "Checked"), d.GetValue("GrpSql", "Enabled")})
        d.Close()
    End Sub

    <Fact>
    Public Sub ExitAsksUntilConfiguredAndTested()
        Dim d = f.StartForm()
        ' With no flag the window counts as unconfigured and asks before exiting.
        d.ClearRegistryFlag()
        ' No keeps the window open; Yes closes and disposes it.
        Assert.Equal({"Do you want to Exit without Configure and Test DB Connection?"}, d.Click("btn_Cancel_Click", "No"))
        Assert.False(d.IsDisposed)
        d.Click("btn_Cancel_Click", "Yes")
        Assert.True(d.IsDisposed)
    End Sub
End Class
