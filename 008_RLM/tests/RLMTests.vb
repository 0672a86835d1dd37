Imports Microsoft.Win32
Imports TestSupport

''' <summary>Runs BELVORIA.exe from a temp folder against the SQL Server stand-in.</summary>
Public Class RLMTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly db As SqlServerFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own program folder,
    ''' disposed again in Dispose.
    ''' </summary>
    Private ReadOnly prog As New ProgramFolder("BELVORIA.exe")

    Public Sub New(f As SqlServerFixture)
        db = f
        prog.WriteFlexReportConfig(db.Sql.ConnectionString())
        ' Each test starts from empty tables, so the expected arrays hold only what that test
        ' imported.
        For Each t In {"tblUserDetailedLog", "log", "tblDeniedUserLog", "tblUserDetailedLogPrev"}
            db.Rows("DELETE FROM " & t)
        Next
        ' The temp setting points at the program folder; DeleteValue with False passes over a
        ' value that is absent instead of throwing, so the four settings start unset.
        CoreRegistry.Set(Sub(k)
                             k.SetValue("temp", prog.Folder)
                             For Each v In {"RLMlicenses", "RLMFeature", "RLMFeatureVersion", "RLMFeatureVersionBoth"}
                                 k.DeleteValue(v, False)
                             Next
                         End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        prog.Dispose()
    End Sub

    ''' <summary>
    ''' Ordering by checkout time, then AppName, keeps the expected arrays in a fixed order when
    ''' sessions share a checkout time.
    ''' </summary>
    Private Function Sessions() As String()
        Return db.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, DateField FROM tblUserDetailedLog ORDER BY CheckedOutDate, AppName")
    End Function

    ' A format 2 log of server srv: header, START, PRODUCT (5 licences of cad 1.0), then the lines.
    Private Function Log(srv As String, ParamArray lines() As String) As String
        ' The START line names the server, which comes back as ServerName; the lines are joined
        ' with LF and the text ends with one.
        Return "RLM Report Log Format 2, version 12.0, parameters: none" & vbLf & "START " & srv & " 06/03/2024 08:00:00" & vbLf &
            "PRODUCT cad 1.0 0 5 0 0 hid contract" & vbLf & String.Join(vbLf, lines) & vbLf
    End Function
    Private Shared Function OutL(user As String, handle As String, time As String, Optional used As Integer = 1) As String
        Return "OUT cad 1.0 0 " & user & " " & user & "pc isv 1 " & used & " 0 " & handle & " 0 100 """" """" """" 06/03 " & time
    End Function
    Private Shared Function InL(user As String, handle As String, time As String) As String
        Return "IN inuse cad 1.0 " & user & " " & user & "pc isv 1 0 0 " & handle & " 06/03 " & time
    End Function

    Private Function WriteFile(name As String, text As String) As String
        Dim p As String = Path.Combine(prog.Folder, name)
        File.WriteAllText(p, text)
        Return p
    End Function

    Private Shared Function Licenses() As String()
        Return CoreRegistry.GetStrings("RLMlicenses")
    End Function

    <Fact>
    Public Sub ImportWritesSessionsUsageAndDenial()
        Dim logFile = WriteFile("rlm.log", Log("lic1", OutL("alice", "1a", "09:00:00"), InL("alice", "1a", "10:30:00"),
                                             "DENY cad 1.0 bob bobpc isv 1 toomany 1 06/03 11:15"))
        Assert.Equal(0, prog.Run("BELVORIA.exe", "IMPORT", logFile, "5053"))

        Assert.Equal({"lic1 alice alicepc cad 1.0 06-03 09:00 06-03 10:30"}, Sessions())
        ' The handle text 1a comes back as LicHandle 26, its value read as hexadecimal.
        Assert.Equal({"26"}, db.Rows("SELECT LicHandle FROM tblUserDetailedLog"))
        ' One log row at the checkout with 1 of 5 used and one at the check-in with 0; MaxLic 5
        ' comes from the PRODUCT line.
        Assert.Equal({"lic1 06-03 09:00 cad 1.0 5 1", "lic1 06-03 10:30 cad 1.0 5 0"},
                     db.Rows("SELECT ServerName, [DateTime], AppName, MaxLic, UsedLic FROM log ORDER BY [DateTime]"))
        ' The denial carries its own time as first and last denial (it once carried 0001-01-01 and was refused).
        Assert.Equal({"bob bobpc cad 1.0 06-03 11:15 06-03 11:15 1"},
                     db.Rows("SELECT UserName, HostName, AppName, FirstDenial, LastDenial, Denials FROM tblDeniedUserLog"))
    End Sub

    <Fact>
    Public Sub ServiceResumesEachEntryAndCompletesOpenCheckout()
        Dim a = WriteFile("a.log", Log("lic1", OutL("alice", "1a", "09:00:00"), InL("alice", "1a", "10:00:00"), OutL("carol", "2b", "10:15:00")))
        Dim b = WriteFile("b.log", Log("lic2", OutL("dave", "3c", "09:30:00"), InL("dave", "3c", "09:45:00")))
        ' Each entry has seven tab-separated fields: the fourth is the log path, the sixth the
        ' number of lines already read and the seventh the text of the last of them, starting at 0
        ' and empty.
        CoreRegistry.Set(Sub(k) k.SetValue("RLMlicenses", {"5053@lic1" & vbTab & vbTab & vbTab & a & vbTab & "FALSE" & vbTab & "0" & vbTab,
                                                 "5054@lic2" & vbTab & vbTab & vbTab & b & vbTab & "FALSE" & vbTab & "0" & vbTab}, RegistryValueKind.MultiString))
        Assert.Equal(0, prog.Run("BELVORIA.exe", "SERVICE"))

        Assert.Equal({"lic1 alice alicepc cad 1.0 06-03 09:00 06-03 10:00", "lic2 dave davepc cad 1.0 06-03 09:30 06-03 09:45"}, Sessions())
        ' The first log has six lines (header, START, PRODUCT and three events), so its position
        ' becomes 6 and the saved text is the checkout still open, which is not yet a session.
        Assert.Equal({"5053@lic1", "", "", a, "FALSE", "6", OutL("carol", "2b", "10:15:00")}, Licenses()(0).Split(CChar(vbTab)))
        ' The second log has five lines, so its position becomes 5 with its check-in as the saved
        ' text.
        Assert.Equal({"5054@lic2", "", "", b, "FALSE", "5", InL("dave", "3c", "09:45:00")}, Licenses()(1).Split(CChar(vbTab)))

        ' Three more lines take the first log to nine; the second run closes the saved open
        ' checkout with its check-in and adds the new session, while the unchanged second log adds
        ' nothing.
        File.AppendAllText(a, InL("carol", "2b", "11:00:00") & vbLf & OutL("erin", "4d", "11:30:00", 2) & vbLf & InL("erin", "4d", "11:45:00") & vbLf)
        Assert.Equal(0, prog.Run("BELVORIA.exe", "SERVICE"))

        Assert.Equal({"lic1 alice alicepc cad 1.0 06-03 09:00 06-03 10:00", "lic2 dave davepc cad 1.0 06-03 09:30 06-03 09:45",
                      "lic1 carol carolpc cad 1.0 06-03 10:15 06-03 11:00", "lic1 erin erinpc cad 1.0 06-03 11:30 06-03 11:45"}, Sessions())
        Assert.Equal("9", Licenses()(0).Split(CChar(vbTab))(5))
        ' Each OUT and IN line adds one log row: 3 + 2 on the first run and 3 on the second make
        ' 8.
        Assert.Equal({"8"}, db.Rows("SELECT COUNT(*) FROM log"))
    End Sub

    <Theory>
    <InlineData("RLMFeature", "cad")>
    <InlineData("RLMFeatureVersionBoth", "cad|cad 1.0")>
    Public Sub FeatureNamingSettings(setting As String, names As String)
        CoreRegistry.Set(Sub(k)
                   ' RLMFeatureVersion is turned off so only the setting under test decides
                   ' AppName: RLMFeature gives cad alone, RLMFeatureVersionBoth gives rows under
                   ' both cad and cad 1.0.
                   k.SetValue("RLMFeatureVersion", 0, RegistryValueKind.DWord)
                   k.SetValue(setting, 1, RegistryValueKind.DWord)
               End Sub)
        ' Format 0 lines read as format 2 ones.
        Dim logFile = WriteFile("rlm.log", Log("lic1", OutL("alice", "1a", "09:00:00"), InL("alice", "1a", "10:30:00"),
                                             "DENY cad 1.0 bob bobpc isv 1 toomany 1 06/03 11:15").Replace("Format 2", "Format 0"))
        Assert.Equal(0, prog.Run("BELVORIA.exe", "IMPORT", logFile))

        ' Ordering puts cad before cad 1.0, as in the split list; the log table is read DISTINCT
        ' because it holds several rows per name.
        Assert.Equal(names.Split("|"c), db.Rows("SELECT AppName FROM tblUserDetailedLog ORDER BY AppName"))
        Assert.Equal(names.Split("|"c), db.Rows("SELECT AppName FROM tblDeniedUserLog ORDER BY AppName"))
        Assert.Equal(names.Split("|"c), db.Rows("SELECT DISTINCT AppName FROM log ORDER BY AppName"))
    End Sub

    ' A format 1 log of lic1: its events take their date from the last timestamp line; an IN names only its handle.
    Private Shared Function Log1(ParamArray lines() As String) As String
        Return "RLM Report Log Format 1, version 12.0, parameters: none" & vbLf & "START lic1 06/03/2024 08:00:00" & vbLf &
            "PRODUCT cad 1.0 0 5 0 0 hid contract" & vbLf & "06/03/2024 09:00" & vbLf & String.Join(vbLf, lines) & vbLf
    End Function

    <Fact>
    Public Sub Format1LogReadsOnAUsCulture()
        Dim logFile = WriteFile("rlm.log", Log1("OUT cad 1.0 alice alicepc isv 1 1a 0 09:05", "OUT cad 1.0 bob bobpc isv 1 2b 0 09:10",
                                                "IN inuse 1 1a 10:30", "DENY cad 1.0 carl carlpc isv 1 toomany 1 06/03 11:15"))
        Dim lang = Environment.GetEnvironmentVariable("LANG")
        ' LANG is set before the run so the started program reads the log under a US culture, and
        ' Finally puts it back so later tests see the environment unchanged even if the run
        ' throws.
        Environment.SetEnvironmentVariable("LANG", "en_US.UTF-8")
        Try
            Assert.Equal(0, prog.Run("BELVORIA.exe", "IMPORT", logFile))
        Finally
            Environment.SetEnvironmentVariable("LANG", lang)
        End Try

        ' The checkout whose handle 1a has an IN becomes a session; the one with handle 2b, never
        ' checked in, remains in tblUserDetailedLogPrev with its checkout time.
        Assert.Equal({"lic1 alice alicepc cad 1.0 06-03 09:05 06-03 10:30"}, Sessions())
        Assert.Equal({"carl 06-03 11:15"}, db.Rows("SELECT UserName, FirstDenial FROM tblDeniedUserLog"))
        Assert.Equal({"bob cad 1.0 06-03 09:10"}, db.Rows("SELECT UserName, AppName, CheckedOutDate FROM tblUserDetailedLogPrev"))
    End Sub

    <Fact>
    Public Sub Format1ServiceReadsTheLinesAfterAnOpenCheckout()
        Dim a = WriteFile("a.log", Log1("OUT cad 1.0 bob bobpc isv 1 2b 0 09:10"))
        CoreRegistry.Set(Sub(k) k.SetValue("RLMlicenses", {"5053@lic1" & vbTab & vbTab & vbTab & a & vbTab & "FALSE" & vbTab & "0" & vbTab}, RegistryValueKind.MultiString))
        ' The first run leaves handle 2b open; the appended IN names only that handle and is
        ' matched to it on the second run, which also reads the denial after it.
        Assert.Equal(0, prog.Run("BELVORIA.exe", "SERVICE"))
        File.AppendAllText(a, "IN inuse 1 2b 11:30" & vbLf & "DENY cad 1.0 dora dorapc isv 1 toomany 1 06/03 11:40" & vbLf)
        Assert.Equal(0, prog.Run("BELVORIA.exe", "SERVICE"))

        Assert.Equal({"lic1 bob bobpc cad 1.0 06-03 09:10 06-03 11:30"}, Sessions())
        Assert.Equal({"dora 06-03 11:40"}, db.Rows("SELECT UserName, FirstDenial FROM tblDeniedUserLog"))
    End Sub

    <Fact>
    Public Sub ServiceRereadsALogThatNoLongerHoldsTheSavedRow()
        Dim a = WriteFile("a.log", Log("lic1", OutL("alice", "1a", "09:00:00"), InL("alice", "1a", "10:00:00")))
        CoreRegistry.Set(Sub(k) k.SetValue("RLMlicenses", {"5053@lic1" & vbTab & vbTab & vbTab & a & vbTab & "FALSE" & vbTab & "5" & vbTab & "gone"}, RegistryValueKind.MultiString))
        ' The saved position 5 with the saved text gone does not match the file's fifth line, so
        ' the whole file is read again and the session is imported.
        Assert.Equal(0, prog.Run("BELVORIA.exe", "SERVICE"))

        Assert.Equal({"lic1 alice alicepc cad 1.0 06-03 09:00 06-03 10:00"}, Sessions())
        ' Skip(5) leaves the position and saved-text fields: 5 again, now with the fifth line, the
        ' check-in, as the saved text.
        Assert.Equal({"5", InL("alice", "1a", "10:00:00")}, Licenses()(0).Split(CChar(vbTab)).Skip(5))
    End Sub
End Class
