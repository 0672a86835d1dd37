Imports Microsoft.Win32
Imports TestSupport

''' <summary>Runs GaldaNia.exe from a temp folder against the SQL Server stand-in.</summary>
Public Class GaldaNiaTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly db As SqlServerFixture
    ''' <summary>
    ''' A new folder for each test, because xUnit creates one instance per test; Dispose releases
    ''' it.
    ''' </summary>
    Private ReadOnly prog As New ProgramFolder("GaldaNia.exe")

    Public Sub New(f As SqlServerFixture)
        db = f
        prog.WriteFlexReportConfig(db.Sql.ConnectionString())
        ' Only the two detailed tables are cleared, the only ones these tests read.
        db.Rows("DELETE FROM tblUserDetailedLog")
        db.Rows("DELETE FROM tblUserDetailedLogPrev")
        CoreRegistry.Set(Sub(k)
                             k.SetValue("temp", prog.Folder)
                             ' Removing the setting means each test starts with no saved entries.
                             k.DeleteValue("BETALMlicenses", False)
                         End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        prog.Dispose()
    End Sub

    Private Const Header As String = "FEATURE | USER NAME@HOST | PID | START | END"

    ''' <summary>
    ''' Builds a data row with the feature, user@host plus a (tty) suffix, the pid, then start and
    ''' end in a date form where a single-digit day follows two spaces.
    ''' </summary>
    Private Shared Function Row(feature As String, user As String, pid As String, day As String, start As String, [end] As String) As String
        Return feature & " | " & user & "(tty) | " & pid & " | Mon Jun  " & day & " " & start & " 2024 | Mon Jun  " & day & " " & [end] & " 2024"
    End Function

    Private Function WriteFile(name As String, ParamArray lines() As String) As String
        Dim p As String = Path.Combine(prog.Folder, name)
        File.WriteAllText(p, String.Join(vbLf, lines) & vbLf)
        Return p
    End Function

    Private Function Sessions() As String()
        Return db.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, DateField FROM tblUserDetailedLog ORDER BY CheckedOutDate")
    End Function

    <Fact>
    Public Sub ImportWritesFinishedSessions()
        Dim logFile = WriteFile("beta.log", Header, Row("cad", "alice@pc1", "100", "3", "09:00:10", "10:30:20"), Row("cam", "bob@pc2", "200", "3", "09:15:00", "09:45:00"))
        Assert.Equal(0, prog.Run("GaldaNia.exe", "IMPORT", logFile))

        ' Without a server the rows carry beta_lm as ServerName; user@host splits at the @, the
        ' (tty) suffix is dropped, and user, host and feature are upper-cased. Stored times show
        ' no seconds.
        Assert.Equal({"beta_lm ALICE PC1 CAD 06-03 09:00 06-03 10:30", "beta_lm BOB PC2 CAM 06-03 09:15 06-03 09:45"}, Sessions())
    End Sub

    <Fact>
    Public Sub ServiceImportsEachEntryUnderItsServerAndResumes()
        Dim a = WriteFile("a.log", Header, Row("cad", "alice@pc1", "100", "3", "09:00:00", "10:00:00"), Row("cam", "bob@pc2", "200", "3", "09:15:00", "09:45:00"))
        Dim b = WriteFile("b.log", Header, Row("cad", "carol@pc3", "300", "4", "08:00:00", "08:30:00"))
        ' Entries have seven tab-separated fields; the first names the server, the fourth the log,
        ' and the sixth and seventh hold the lines read and the last of them, starting at 0 and
        ' empty.
        CoreRegistry.Set(Sub(k) k.SetValue("BETALMlicenses", {String.Join(vbTab, {"srvA", "", "", a, "FALSE", "0", ""}),
                                                              String.Join(vbTab, {"srvB", "", "", b, "FALSE", "0", ""})}, RegistryValueKind.MultiString))
        Assert.Equal(0, prog.Run("GaldaNia.exe", "SERVICE"))

        ' dtIn once kept entry 1's row, so entry 2's read took in a second log besides its own.
        Assert.Equal({"srvA ALICE PC1 CAD 06-03 09:00 06-03 10:00", "srvA BOB PC2 CAM 06-03 09:15 06-03 09:45",
                      "srvB CAROL PC3 CAD 06-04 08:00 06-04 08:30"}, Sessions())
        ' The new positions are written back (they once stayed at 0, so every run imported all again).
        Dim entries = CoreRegistry.GetStrings("BETALMlicenses")
        ' After the run the second field repeats the server name; the first log has a header and
        ' two rows, so its position is 3 and the saved text is its last row.
        Assert.Equal({"srvA", "srvA", "", a, "FALSE", "3", Row("cam", "bob@pc2", "200", "3", "09:15:00", "09:45:00")}, entries(0).Split(CChar(vbTab)))
        ' The second log has a header and one row, hence 2.
        Assert.Equal({"2", Row("cad", "carol@pc3", "300", "4", "08:00:00", "08:30:00")}, entries(1).Split(CChar(vbTab)).Skip(5))

        ' With one more row, the second run imports only that row under srvA and the position
        ' moves to 4.
        File.AppendAllText(a, Row("cad", "dave@pc4", "400", "3", "11:00:00", "11:20:00") & vbLf)
        Assert.Equal(0, prog.Run("GaldaNia.exe", "SERVICE"))

        Assert.Equal({"srvA ALICE PC1 CAD 06-03 09:00 06-03 10:00", "srvA BOB PC2 CAM 06-03 09:15 06-03 09:45",
                      "srvA DAVE PC4 CAD 06-03 11:00 06-03 11:20", "srvB CAROL PC3 CAD 06-04 08:00 06-04 08:30"}, Sessions())
        Assert.Equal("4", CoreRegistry.GetStrings("BETALMlicenses")(0).Split(CChar(vbTab))(5))
    End Sub

    <Fact>
    Public Sub ImportKeepsASessionWithoutEndAsOpen()
        Dim logFile = WriteFile("beta.log", Header, Row("cad", "alice@pc1", "100", "3", "09:00:10", "10:30:20"),
                                "cam | bob@pc2(tty) | 200 | Mon Jun  3 11:00:00 2024 |")
        Assert.Equal(0, prog.Run("GaldaNia.exe", "IMPORT", logFile))

        ' A row with an empty END is a session still open: it stays out of tblUserDetailedLog and
        ' goes to tblUserDetailedLogPrev with LicenseSystem BETALM.
        Assert.Equal({"beta_lm ALICE PC1 CAD 06-03 09:00 06-03 10:30"}, Sessions())
        Assert.Equal({"beta_lm BOB PC2 CAM 06-03 11:00 BETALM"}, db.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, LicenseSystem FROM tblUserDetailedLogPrev"))
    End Sub

    <Fact>
    Public Sub ReaderReleasesTheLog()
        Dim logFile = WriteFile("beta.log", Header, Row("cad", "alice@pc1", "100", "3", "09:00:10", "10:30:20"))
        ' The reader class is loaded from the program's own assembly and called late-bound through
        ' Object, so fillDataTable and RunLogReader are resolved by name at run time.
        Dim reader As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(prog.Folder, "GaldaNia.exe")).GetType("beta_lm.beta_lm_LogReader"))
        Dim dtIn As New DataTable
        ' Seven untyped columns; the reader receives this table as the last argument of
        ' fillDataTable.
        For Each c In {"CompleteLog", "FullPath", "TimeZone", "LastRowId", "LastRowString", "FileSize", "FirstRowString"}
            dtIn.Columns.Add(c)
        Next
        Dim ds As DataSet = reader.RunLogReader(reader.fillDataTable(True, logFile, 0, 0, "", 0, "", dtIn))
        ' The one data row gives one row in Output1; the header line yields none.
        Assert.Equal(1, ds.Tables("Output1").Rows.Count)
        ' Opening without sharing fails while the reader still holds the file.
        File.Open(logFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub
End Class
