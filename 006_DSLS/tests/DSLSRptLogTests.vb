''' <summary>
''' Writes log text to temporary files, feeds it to LoadDSLSReportLog and checks the Detailed and
''' Denials tables it returns. It also checks the row id and row text the method hands back through
''' its by-reference arguments. Sessions turns each detailed row into one string so whole tables
''' compare as arrays. The resume test passes one call's id and text into the next call with False,
''' so only lines after the saved one are read. A saved row that no longer matches resets the id to
''' 0.
''' </summary>
Public Class DSLSRptLogTests

    ' Old style: date, time, level, server, product, |host|, then the event. "!" style: fields split on "!".
    Private Const OldStyle As String =
        "2026/01/05 08:00:00:000 I DSLS1 LICENSESERV server started" & vbCrLf &
        "2026/01/05 10:00:00:100 I DSLS1 CAT3DX |pc1| license granted to client anna (pid 12)" & vbCrLf &
        "2026/01/05 10:30:00:200 I DSLS1 CAT3DX |pc1| license detached from client anna (pid 12)" & vbCrLf &
        "2026/01/05 11:00:00:300 I DSLS1 CAT3DX |pc2| license granted to client bert (pid 13)" & vbCrLf &
        "2026/01/05 11:45:00:400 I DSLS1 CAT3DX |pc2| license detached by timeout from client bert (pid 13)" & vbCrLf &
        "2026/01/05 12:00:00:500 W LICENSESERV CAT3DX(1.00) not granted, no more available license |pc3| from client carl (pid 14)" & vbCrLf
    Private Const BangStyle As String =
        "2026/01/05 13:00:00:000 I LICENSESERV !Grant!MDX!1!a!b!c!d!pc4 (10.0.0.4)!e!dora!" & vbCrLf &
        "2026/01/05 14:00:00:000 I LICENSESERV !Return!MDX!1!a!b!c!d!pc4 (10.0.0.4)!e!dora!" & vbCrLf

    ''' <summary>
    ''' GetTempFileName creates a new empty file, which is then overwritten with the log text, so
    ''' each call gets its own path.
    ''' </summary>
    Private Function WriteLog(text As String) As String
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, text)
        Return path
    End Function

    ''' <summary>
    ''' Times are cut to hours and minutes, so the milliseconds in the log lines make no difference.
    ''' Out is the checkout time and in is the return time.
    ''' </summary>
    Private Function Sessions(t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("User") & "@" & r("Host") & " " & r("Product") & " " &
            CDate(r("DateAndTimeOut")).ToString("HH:mm") & "-" & CDate(r("DateAndTimeIn")).ToString("HH:mm"))).ToArray()
    End Function

    <Fact>
    Public Sub WholeLogGivesSessionsAndDenials()
        Dim id As Long = 0, last As String = ""
        Dim ds As DataSet = New DSLS.DSLSRptLog().LoadDSLSReportLog(WriteLog(OldStyle & BangStyle), True, id, last)

        ' The denial makes no session of its own (it once took the line before's IN).
        Assert.Equal({"anna@pc1 CAT3DX 10:00-10:30", "bert@pc2 CAT3DX 11:00-11:45", "dora@pc4 MDX 13:00-14:00"}, Sessions(ds.Tables("Detailed")))
        Dim d As DataRow = ds.Tables("Denials").Rows.Cast(Of DataRow).Single()
        Assert.Equal({"CAT3DX(1.00)", "carl", "pc3", "1"}, {d("Product"), d("User"), d("Host"), d("Count")})
        ' Six old-style lines and two bang-style lines, so the id ends at 8 and the text is the
        ' last line, the 14:00 return.
        Assert.Equal(8, id)
        Assert.StartsWith("2026/01/05 14:00", last)
    End Sub

    <Fact>
    Public Sub OneCharacterLineIsRead()
        Dim id As Long = 0, last As String = ""
        Dim ds As DataSet = New DSLS.DSLSRptLog().LoadDSLSReportLog(WriteLog(OldStyle & "-" & vbCrLf & BangStyle), True, id, last)
        Assert.Equal({"anna@pc1 CAT3DX 10:00-10:30", "bert@pc2 CAT3DX 11:00-11:45", "dora@pc4 MDX 13:00-14:00"}, Sessions(ds.Tables("Detailed")))
        ' The one-character line still counts as a line, so the id is 9 instead of 8, and the
        ' sessions are unchanged.
        Assert.Equal(9, id)
    End Sub

    <Fact>
    Public Sub ResumeReadsOnlyAddedLinesOrAsksForReRead()
        Dim path As String = WriteLog(OldStyle)
        Dim id As Long = 0, last As String = ""
        Dim reader As New DSLS.DSLSRptLog()
        reader.LoadDSLSReportLog(path, True, id, last)
        File.AppendAllText(path, BangStyle)

        ' Resuming after row 6 reads only the two appended lines, giving one session and no
        ' denial, and moves the id to 8.
        Dim ds As DataSet = reader.LoadDSLSReportLog(path, False, id, last)
        Assert.Equal({"dora@pc4 MDX 13:00-14:00"}, Sessions(ds.Tables("Detailed")))
        Assert.Empty(ds.Tables("Denials").Rows)
        Assert.Equal(8, id)

        ' The saved row no longer matches: the log was replaced.
        File.WriteAllText(path, OldStyle & OldStyle)
        ' Row 8 of the doubled old-style log is now its second line, not the saved 14:00 line. The
        ' id therefore goes back to 0 and the text becomes a re-read request.
        reader.LoadDSLSReportLog(path, False, id, last)
        Assert.Equal(0, id)
        Assert.Equal("FENROTOR World Re-read this log", last)
    End Sub

    <Fact>
    Public Sub OnlyDenials()
        Dim id As Long = 0, last As String = ""
        ' The extra True leaves Detailed empty and fills only Denials.
        Dim ds As DataSet = New DSLS.DSLSRptLog().LoadDSLSReportLog(WriteLog(OldStyle & BangStyle), True, id, last, True)
        Assert.Empty(ds.Tables("Detailed").Rows)
        Assert.Equal("carl", ds.Tables("Denials").Rows.Cast(Of DataRow).Single()("User"))
    End Sub
End Class
