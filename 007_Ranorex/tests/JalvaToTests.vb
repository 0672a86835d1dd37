Imports TestSupport

''' <summary>
''' JalvaTo run as its users run it (mono bin/JalvaTo.exe logfile server), on the SQL Server
''' stand-in with db/FlexReport.sql, and its reader on the same made-up log.
''' </summary>
Public Class JalvaToTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' xUnit hands this fixture in once and shares it across every test of the class, so database
    ''' rows remain between tests; this class clears no tables.
    ''' </summary>
    Private ReadOnly db As SqlServerFixture

    Public Sub New(db As SqlServerFixture)
        Me.db = db
    End Sub

    ' erik's session began before the file, anna's and bert's end in it, carl's stays open.
    Private Const Log As String =
        "time;event;feature;user;host;session;count" & vbLf &
        "2026-03-02 07:50:00;Release;Ranorex Studio;erik;pc-erik;999;1" & vbLf &
        "2026-03-02 08:15:00;Lease;Ranorex Studio;anna;pc-anna;1001;1" & vbLf &
        "2026-03-02 09:00:30;Lease;Ranorex Runtime;bert;pc-bert;1002;2" & vbLf &
        "2026-03-02 10:00:00;Lease;Ranorex Studio;carl;pc-carl;1003;1" & vbLf &
        "2026-03-02 11:40:12;Release;Ranorex Studio;anna;pc-anna;1001;1" & vbLf &
        "2026-03-02 12:05:00;Release;Ranorex Runtime;bert;pc-bert;1002;2" & vbLf

    <Fact>
    Public Sub CommandLineImportWritesTheFinishedSessions()
        Using prog As New ProgramFolder("JalvaTo.exe")
            prog.WriteFlexReportConfig(db.Sql.ConnectionString())
            Dim logPath As String = IO.Path.Combine(prog.Folder, "ranorex.log")
            IO.File.WriteAllText(logPath, Log)

            ' Exit code 0 is expected; the arguments are the log path and the server name, which
            ' comes back as ServerName in every stored row.
            Assert.Equal(0, prog.Run("JalvaTo.exe", logPath, "RNX01"))

            ' Only sessions with both a Lease and a Release are stored: the one released before
            ' any lease and the one never released are absent. DateField takes the Release time
            ' and CheckedOutDate the Lease time, e.g. 11:40 and 08:15 for session 1001, while
            ' LicHandle and Licenses take the session id and the leased count.
            Assert.Equal({"RNX01 anna pc-anna Ranorex Studio 03-02 11:40 03-02 08:15 1001 1",
                          "RNX01 bert pc-bert Ranorex Runtime 03-02 12:05 03-02 09:00 1002 2"},
                         db.Rows("SELECT ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle, Licenses FROM tblUserDetailedLog ORDER BY UserName"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadDataGivesOneRowPerSessionWithTheTimesInTheFile()
        Dim logPath As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(logPath, Log)

        ' bComplete True reads the whole file, so lastRowId 0 and the empty lastRowString are
        ' never compared; the header is dropped because its event column reads event.
        Dim table As DataTable = New RanorexReader.RanorexReader().ReadData(logPath, True, 0, "").Tables("Detailed")

        ' Rows follow the order of each session's first line, so the release-only session comes
        ' first; a DBNull time joins as empty text, leaving a trailing or doubled space.
        Assert.Equal({"erik Ranorex Studio pc-erik 999 1 03-02 07:50 ",
                      "anna Ranorex Studio pc-anna 1001 1 03-02 11:40 03-02 08:15",
                      "bert Ranorex Runtime pc-bert 1002 2 03-02 12:05 03-02 09:00",
                      "carl Ranorex Studio pc-carl 1003 1  03-02 10:00"},
                     table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("UserName"), r("Feature"), r("HostName"), r("SessionId"), r("LeasedCount"),
                         If(IsDBNull(r("DateAndTimeIn")), "", CDate(r("DateAndTimeIn")).ToString("MM-dd HH:mm")),
                         If(IsDBNull(r("DateAndTimeOut")), "", CDate(r("DateAndTimeOut")).ToString("MM-dd HH:mm")))).ToArray())
        IO.File.Delete(logPath)
    End Sub
End Class
