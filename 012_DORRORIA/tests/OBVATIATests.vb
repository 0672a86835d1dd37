Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports TestSupport

''' <summary>
''' OBVATIA run as its users run it (mono bin/OBVATIA.exe IMPORT|SERVICE), on the SQL Server
''' stand-in with db/FlexReport.sql and on logs made here.
''' </summary>
Public Class OBVATIATests

    Private Const RegKey As String = "SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"

    ' Two users check "solver" out and in, carol is denied, dave's checkout stays open.
    Private Shared ReadOnly Log1 As String =
        "[Mon Jan 15 09:00:00 2024] (lstc) server started" & vbLf &
        Lic("10:00:05", "alice 1001@ws01 solver licenses=2 started") &
        Lic("10:05:10", "bob 2002@ws02 solver started") &
        Lic("10:06:00", "carol 3003@ws03 solver queued") &
        Lic("11:30:00", "alice 1001@ws01 solver released") &
        Lic("12:15:00", "bob 2002@ws02 solver released") &
        Lic("13:00:00", "dave 4004@ws04 mesher licenses=1 started")
    Private Shared ReadOnly Log2 As String =
        Lic("09:30:00", "erin 5005@ws05 cad licenses=1 started") &
        Lic("10:45:00", "erin 5005@ws05 cad released")

    Private Shared Function Lic(time As String, text As String) As String
        Return "[Mon Jan 15 " & time & " 2024] (lstc) LIC: " & text & vbLf
    End Function

    Private Shared Function Entry(server As String, port As String, logPath As String, Optional rowId As String = "0", Optional rowString As String = "") As String
        Return String.Join(vbTab, {port & "@" & server, server, port, logPath, "FALSE", rowId, rowString})
    End Function

    Private Shared Function Start(sql As SqlServerStandIn, prog As ProgramFolder, ParamArray entries() As String) As ProgramFolder
        prog.WriteFlexReportConfig(sql.ConnectionString(), "ConnectionStringServer")
        TestRegistry.Use()
        Using key = Registry.LocalMachine.CreateSubKey(RegKey)
            key.SetValue("temp", prog.Folder)
            key.SetValue("DebugLog", -1)
            key.SetValue("LSTClicenses", entries, RegistryValueKind.MultiString)
        End Using
        Return prog
    End Function

    Private Shared Function WriteLog(prog As ProgramFolder, name As String, text As String) As String
        Dim logPath As String = Path.Combine(prog.Folder, name)
        File.WriteAllText(logPath, text)
        Return logPath
    End Function

    ''' <summary>Each row's columns joined by spaces; times as HH:mm.</summary>
    Private Shared Function Rows(sql As SqlServerStandIn, query As String) As String()
        Return SqlServerFixture.Rows(sql.ConnectionString(), query, " ", "HH:mm")
    End Function

    ''' <summary>LSTClicenses as the program left it (Mono keeps the registry in values.xml).</summary>
    Private Shared Function Positions() As String()
        Dim doc As New System.Xml.XmlDocument()
        doc.Load(Path.Combine(TestRegistry.Folder, "LocalMachine", "software", "fenrotor world", "fenrotor flexreport core", "values.xml"))
        Return doc.SelectNodes("/values/value[@name='LSTClicenses']/string").Cast(Of System.Xml.XmlNode).Select(
            Function(n) String.Join(" | ", n.InnerText.Split(CChar(vbTab)).Skip(5))).ToArray()
    End Function

    Private Const Sessions As String = "SELECT UserName, UserHost, AppName, CheckedOutDate, DateField, LicHandle, Licenses FROM tblUserDetailedLog ORDER BY UserName"
    Private Const OpenCheckouts As String = "SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, LicHandle, Licenses, LicenseSystem FROM tblUserDetailedLogPrev"

    <Fact>
    Public Sub ImportWritesSessionsDenialAndOpenCheckout()
        Using sql As New SqlServerStandIn(), prog = Start(sql, New ProgramFolder("OBVATIA.exe"))
            ' frank's denials: two within 60 s of each other, two later ones a row each.
            Dim denials As String = Lic("14:00:00", "frank 6006@ws06 solver queued") & Lic("14:00:30", "frank 6006@ws06 solver queued") &
                Lic("14:05:00", "frank 6006@ws06 solver queued") & Lic("14:20:00", "frank 6006@ws06 solver queued")
            ' gina's action words carry a comma; her checkout once counted as a check-in.
            Dim gina As String = Lic("15:00:00", "gina 7007@ws07 cad licenses=1 started,") & Lic("15:30:00", "gina 7007@ws07 cad released,")
            Assert.Equal(0, prog.Run("OBVATIA.exe", "IMPORT", WriteLog(prog, "lstc.log", Log1 & denials & gina)))

            ' bob's line has no count: 0 licenses (it once took alice's 2 from the line before).
            Assert.Equal({"ALICE WS01 SOLVER 10:00 11:30 1001 2", "BOB WS02 SOLVER 10:05 12:15 2002 0", "GINA WS07 CAD 15:00 15:30 7007 1"}, Rows(sql, Sessions))
            Assert.Equal({"CAROL WS03 SOLVER 10:06 10:06 1", "FRANK WS06 SOLVER 14:00 14:00 2", "FRANK WS06 SOLVER 14:05 14:05 1", "FRANK WS06 SOLVER 14:20 14:20 1"},
                         Rows(sql, "SELECT UserName, HostName, AppName, FirstDenial, LastDenial, Denials FROM tblDeniedUserLog ORDER BY UserName, FirstDenial"))
            Assert.Equal({" DAVE WS04 MESHER 13:00 4004 1 DORRORIA"}, Rows(sql, OpenCheckouts))

            ' The debug log names the database but not the password.
            Dim debugLog As String = {Path.Combine(prog.Folder, "FENROTORFlexReportDORRORIADebug.log"), prog.Folder & "\FENROTORFlexReportDORRORIADebug.log"}.First(AddressOf File.Exists)
            Assert.Contains("Initial Catalog=FlexReport", File.ReadAllText(debugLog))
            Assert.DoesNotContain("Password", File.ReadAllText(debugLog))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceResumesEachEntryAndPairsTheOpenCheckoutLater()
        Using sql As New SqlServerStandIn(), prog As New ProgramFolder("OBVATIA.exe", "GaldaNia.exe")
            Dim log1Path As String = WriteLog(prog, "lic1.log", Log1)
            Start(sql, prog, Entry("lic1", "31010", log1Path), Entry("lic2", "31011", WriteLog(prog, "lic2.log", Log2)))

            Assert.Equal(0, prog.Run("OBVATIA.exe", "SERVICE"))
            Assert.Equal({"7 | " & Lic("13:00:00", "dave 4004@ws04 mesher licenses=1 started").Trim(),
                          "2 | " & Lic("10:45:00", "erin 5005@ws05 cad released").Trim()}, Positions())
            Assert.Equal({"ALICE WS01 SOLVER 10:00 11:30 1001 2", "BOB WS02 SOLVER 10:05 12:15 2002 0", "ERIN WS05 CAD 09:30 10:45 5005 1"}, Rows(sql, Sessions))
            Assert.Equal({"lic1 DAVE WS04 MESHER 13:00 4004 1 DORRORIA"}, Rows(sql, OpenCheckouts))

            ' Another importer's run with no open checkout of its own leaves dave's stored one.
            Assert.Equal(0, prog.Run("GaldaNia.exe", "IMPORT", WriteLog(prog, "beta.log", "FEATURE | USER NAME@HOST | PID | START | END" & vbLf &
                "cad | gina@ws07(tty) | 700 | Mon Jan 15 14:00:00 2024 | Mon Jan 15 14:30:00 2024" & vbLf)))
            Assert.Equal({"lic1 DAVE WS04 MESHER 13:00 4004 1 DORRORIA"}, Rows(sql, OpenCheckouts))

            File.AppendAllText(log1Path, Lic("15:45:00", "dave 4004@ws04 mesher released"))
            Assert.Equal(0, prog.Run("OBVATIA.exe", "SERVICE"))

            ' Only the new line is read: no session twice; dave's check-in closes his stored checkout.
            Assert.Equal({"ALICE WS01 SOLVER 10:00 11:30 1001 2", "BOB WS02 SOLVER 10:05 12:15 2002 0",
                          "DAVE WS04 MESHER 13:00 15:45 4004 1", "ERIN WS05 CAD 09:30 10:45 5005 1", "GINA WS07 CAD 14:00 14:30 0 0"}, Rows(sql, Sessions))
            Assert.Empty(Rows(sql, OpenCheckouts))
            Assert.StartsWith("8 | ", Positions()(0))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceKeepsThePositionOfAnEntryWhoseLogIsMissing()
        Using sql As New SqlServerStandIn(), prog As New ProgramFolder("OBVATIA.exe")
            Dim missing As String = Entry("lic2", "31011", Path.Combine(prog.Folder, "gone.log"), "5", "row five")
            Start(sql, prog, Entry("lic1", "31010", WriteLog(prog, "lic1.log", Log2)), missing)

            Assert.Equal(0, prog.Run("OBVATIA.exe", "SERVICE"))
            ' It once got the position of the entry before it.
            Assert.Equal("5 | row five", Positions()(1))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceKeepsThePositionWhenTheSessionsCannotBeStored()
        Using sql As New SqlServerStandIn(), prog As New ProgramFolder("OBVATIA.exe")
            Start(sql, prog, Entry("lic1", "31010", WriteLog(prog, "lic1.log", Log2)))
            Using c As New SqlConnection(sql.ConnectionString()), cmd As New SqlCommand("DROP TABLE tblUserDetailedLog", c)
                c.Open()
                cmd.ExecuteNonQuery()
            End Using

            Assert.Equal(0, prog.Run("OBVATIA.exe", "SERVICE"))
            ' erin's session was rolled back: her lines are read again next run (they were once skipped).
            Assert.Equal("0 | ", Positions()(0))
        End Using
    End Sub

End Class
