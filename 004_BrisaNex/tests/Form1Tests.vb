Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports TestSupport

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives BrisaNex.Form1 through its own handlers on the SQL Server stand-in with db/FlexReport.sql
' loaded; the form's message boxes and file dialogs are answered by ModalAnswers.
Public Class Form1Tests

    ''' <summary>
    ''' Registry key under which the form keeps its settings. Tests read values from it to check
    ''' that a change in the window is written at once, and SavedSettingsComeBackInANewWindow
    ''' depends on what one window leaves here for the next.
    ''' </summary>
    Private Const RegKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
    ''' <summary>
    ''' Seeded days of March 2024. Each day gives two log rows (UsedLic 2 and UsedLic 0) and one
    ''' detailed row, so there are 10 log rows and 5 detailed rows in all. A range of 4 to 16 March
    ''' holds days 5, 10 and 15, which is 6 log rows and 3 detailed rows.
    ''' </summary>
    Private Shared ReadOnly Days() As Integer = {1, 5, 10, 15, 20}

    ''' <summary>
    ''' Finds a control by name anywhere in the form, including nested containers. An unknown name
    ''' fails on the (0) index and a control of another type fails in CType, so a renamed or retyped
    ''' control stops the test right here.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Builds n answers that all press OK, one delegate repeated n times. The callers pick n well
    ''' above the number of messages their asserts expect, for example 20 where two are expected.
    ''' </summary>
    Private Shared Function OKs(ByVal n As Integer) As Action(Of Form)()
        Return Enumerable.Repeat(ModalAnswers.Press(DialogResult.OK), n).ToArray()
    End Function

    Private Shared Function Scalar(ByVal cs As String, ByVal sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(cs), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                ' AddWithValue takes the SQL type from the .NET value. A DateTime goes as a date,
                ' and the text values from Seed go as strings that the server converts to the
                ' column type, for example "1" into an id column.
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' Setup rows, and log / detailed rows of FeatA (used) and FeatB (unused) on 1, 5, 10, 15 and 20 March.
    Private Shared Sub Seed(ByVal cs As String)
        ' Each entry is a statement and its values separated by "|", so no value may contain "|".
        ' The membership and junction rows use id 1 for user, host, group, feature and server,
        ' which is the single row put into each of those tables above, so these entries must stay
        ' after them.
        For Each sql As String In {
            "INSERT INTO tblAppName (AppName, Description) VALUES (@p0, @p1)|FeatA|Feature A",
            "INSERT INTO tblAppName (AppName, Description) VALUES (@p0, @p1)|FeatB|Feature B",
            "INSERT INTO tblServerNames (ServerName, Description) VALUES (@p0, @p1)|srv1|Server 1",
            "INSERT INTO tblUserDetails (UserName) VALUES (@p0)|alice",
            "INSERT INTO tblHostDetails (HostName) VALUES (@p0)|host1",
            "INSERT INTO tblGroups (GroupName, GroupDescription) VALUES (@p0, @p1)|G1|Group 1",
            "INSERT INTO tblHostGroups (HostGroupName, HostGroupDescription) VALUES (@p0, @p1)|HG1|Host group 1",
            "INSERT INTO tblAppGroups (AppGroupName, Description) VALUES (@p0, @p1)|AG1|Feature group 1",
            "INSERT INTO tblServerGroups (ServerGroupName, Description) VALUES (@p0, @p1)|SG1|Server group 1",
            "INSERT INTO tblProjects (Project) VALUES (@p0)|P1",
            "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)|User|a*|G1",
            "INSERT INTO tblUserNameGroup (UserName, GroupId) VALUES (@p0, @p1)|1|1",
            "INSERT INTO tblUserNameHostGroup (HostName, HostGroupId) VALUES (@p0, @p1)|1|1",
            "INSERT INTO tblAppGroupsJunction (AppGroupName, AppName) VALUES (@p0, @p1)|AG1|1",
            "INSERT INTO tblServerGroupsJunction (ServerGroupName, ServerName) VALUES (@p0, @p1)|SG1|1"}
            ' parts(0) is the statement and every later part becomes one parameter. For example,
            ' the wildcard entry gives @p0 = User, @p1 = a* and @p2 = G1.
            Dim parts() As String = sql.Split("|"c)
            Scalar(cs, parts(0), parts.Skip(1).ToArray())
        Next
        For Each d As Integer In Days
            ' Every seeded row is stamped 10:00 on its day, so it falls inside any range whose
            ' first and last days include that day.
            Dim t As New DateTime(2024, 3, d, 10, 0, 0)
            Scalar(cs, "INSERT INTO log (ServerName, [DateTime], AppName, MaxLic, UsedLic, Linger) VALUES ('srv1', @p0, 'FeatA', 5, 2, 0)", t)
            ' The FeatB rows have UsedLic 0. These five are the rows the prune removes, while the
            ' five FeatA rows with UsedLic 2 stay.
            Scalar(cs, "INSERT INTO log (ServerName, [DateTime], AppName, MaxLic, UsedLic, Linger) VALUES ('srv1', @p0, 'FeatB', 5, 0, 0)", t)
            ' @p0 fills both DateField and CheckedOutDate, and the day number becomes LicHandle,
            ' so each of the five detailed rows has its own handle.
            Scalar(cs, "INSERT INTO tblUserDetailedLog (ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle, Licenses) VALUES ('srv1', 'alice', 'host1', 'FeatA', @p0, @p0, @p1, 1)", t, d)
        Next
    End Sub

    ' The form, shown, switched to SQL Server and pointed at the stand-in's FlexReport database.
    ' Compact (Button1) with "Delete rows with 0 licenses used", backing up to folder; it shows
    ' only its first message and "BackUp Created".
    Private Shared Sub CompactAndPrune(ByVal f As Form, ByVal folder As String)
        ' The backup folder and the prune box are set before the click because Button1 reads them
        ' when it runs. The prune box is what makes the rows with UsedLic 0 go.
        Ctl(Of TextBox)(f, "txtSQLBkpLoc").Text = folder
        Ctl(Of CheckBox)(f, "CheckBoxDelete0").Checked = True
        ' Twenty OK answers, far more than the two messages expected. Seen must equal exactly the
        ' warning and the backup message, in that order, so any other message, such as an error,
        ' fails the test.
        Using answers As New ModalAnswers(OKs(20))
            Ctl(Of Button)(f, "Button1").PerformClick()
            Assert.Equal({"Before proceeding stop all FENROTOR services and start them after ready.", "BackUp Created"}, answers.Seen)
        End Using
    End Sub

    ''' <summary>
    ''' Opens a window set to the test database with user and password sa. Setting these controls
    ''' also writes them to the registry key, as the last test checks for the server name, and that
    ''' is how SavedSettingsComeBackInANewWindow finds them in a new window.
    ''' </summary>
    Private Shared Function SqlForm(ByVal db As SqlServerStandIn) As BrisaNex.Form1
        ' TestRegistry.Use runs before the form exists, so it is in place before the window opens
        ' and starts reading or writing its settings.
        TestRegistry.Use()
        Dim f As New BrisaNex.Form1()
        ' The form is shown first, so the values set below come after anything the window fills in
        ' from saved settings when it opens.
        f.Show()
        Ctl(Of RadioButton)(f, "rbtnDBSQL").Checked = True
        Ctl(Of TextBox)(f, "txtServerName").Text = db.Server
        Ctl(Of TextBox)(f, "txtDBName").Text = SqlServerStandIn.Database
        Ctl(Of TextBox)(f, "txtUsrId").Text = "sa"
        Ctl(Of TextBox)(f, "txtUsrPwd").Text = "sa"
        Return f
    End Function

    ''' <summary>
    ''' Snapshot of the schema as one line per column, in the form table.column type, sorted by
    ''' table and column. Two equal strings therefore mean the same tables, columns and data types.
    ''' Indexes, sizes and nullability are not part of it.
    ''' </summary>
    Private Shared Function Columns(ByVal cs As String) As String
        Using cn As New SqlConnection(cs), cmd As New SqlCommand("SELECT TABLE_NAME, COLUMN_NAME, DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS ORDER BY TABLE_NAME, COLUMN_NAME", cn)
            cn.Open()
            Dim s As New Text.StringBuilder
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    s.AppendLine(rd(0) & "." & rd(1) & " " & rd(2))
                End While
            End Using
            Return s.ToString()
        End Using
    End Function

    <Fact>
    Public Sub Button1_BacksUpKeepsSchemaAndPrunesUnusedLogRows()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Dim cs As String = db.ConnectionString()
            Seed(cs)
            ' Taken after seeding and before the click, so the assert below fails if compacting or
            ' pruning drops, adds or retypes any column.
            Dim schema As String = Columns(cs)
            Dim folder As String = Path.Combine(db.DataFolder, "bkp")
            Directory.CreateDirectory(folder)
            CompactAndPrune(f, folder)
            ' Button1 writes its backup file into the chosen folder.
            Assert.True(File.Exists(Path.Combine(folder, "FlexReport.BAK")))
            Assert.Equal(schema, Columns(cs))
            ' Counts are compared as Object: COUNT(*) is a boxed Integer, so the literal must be
            ' an Integer too. Of the 10 seeded log rows, the 5 FeatB rows with UsedLic 0 are gone
            ' and the 5 FeatA rows remain.
            Assert.Equal(0, Scalar(cs, "SELECT COUNT(*) FROM log WHERE UsedLic = 0"))
            Assert.Equal(5, Scalar(cs, "SELECT COUNT(*) FROM log WHERE UsedLic <> 0"))
        End Using
    End Sub

    ' A tblLogTemp left over from an earlier run: the prune keeps log's own rows.
    <Fact>
    Public Sub Button1_PruneKeepsTheLogWhenTblLogTempIsLeftOver()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Dim cs As String = db.ConnectionString()
            Seed(cs)
            ' SELECT INTO with a false condition makes an empty tblLogTemp with the same columns
            ' as log. This is the leftover table the prune has to cope with.
            Scalar(cs, "SELECT * INTO tblLogTemp FROM log WHERE 1=2")
            ' The leftover table gets one row of its own, from server 'old' in 2020, so any leak
            ' of it into log would show in the counts below.
            Scalar(cs, "INSERT INTO tblLogTemp (ServerName, [DateTime], AppName, MaxLic, UsedLic, Linger) VALUES ('old', @p0, 'FeatA', 5, 1, 0)", New Date(2020, 1, 1))
            CompactAndPrune(f, db.DataFolder)
            ' Exactly the 5 used srv1 rows remain. The leftover row did not enter log, and no
            ' seeded used row was lost.
            Assert.Equal(5, Scalar(cs, "SELECT COUNT(*) FROM log"))
            Assert.Equal(5, Scalar(cs, "SELECT COUNT(*) FROM log WHERE UsedLic <> 0 AND ServerName = 'srv1'"))
        End Using
    End Sub

    <Fact>
    Public Sub Move_CopiesSetupTablesAndTheDateRangeToTheNewDatabase()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Seed(db.ConnectionString())
            ' Name of the database Move creates. MoveRange reuses it, so the second call below
            ' writes over the same database.
            Ctl(Of TextBox)(f, "txtBackupDBName").Text = "FlexReportBak"
            ' Move between the two days shows only its first and its last message.
            Dim MoveRange = Sub(ByVal first As Date, ByVal last As Date)
                                Ctl(Of DateTimePicker)(f, "DateTimePicker1").Value = first
                                Ctl(Of DateTimePicker)(f, "DateTimePicker2").Value = last
                                Using answers As New ModalAnswers(OKs(60))
                                    Ctl(Of Button)(f, "ButtonMove").PerformClick()
                                    Assert.Equal({"Before proceeding stop all FENROTOR services and start them after ready.", "Ready.!"}, answers.Seen)
                                End Using
                            End Sub
            ' 4 to 16 March takes days 5, 10 and 15, which gives 2 log rows and 1 detailed row per
            ' day.
            MoveRange(New Date(2024, 3, 4), New Date(2024, 3, 16))
            Dim bak As String = db.ConnectionString("FlexReportBak")
            ' The new database must carry the three indexes under these names, including the one
            ' whose name starts with an underscore.
            Assert.Equal(3, Scalar(bak, "SELECT COUNT(*) FROM sys.indexes WHERE name IN ('IX_tblUserDetailedLog_DateField', 'IX_tblUserDetailedLogprev_Datefield', '_IX_tblUserDetailedLog_AppName_DateField')"))
            For Each table As String In {"tblAppName", "tblServerNames", "tblUserDetails", "tblHostDetails", "tblGroups", "tblHostGroups", "tblAppGroups", "tblServerGroups", "tblProjects", "tblWildcard",
                                           "tblUserNameGroup", "tblUserNameHostGroup", "tblAppGroupsJunction", "tblServerGroupsJunction"}
                ' Setup tables are copied whole: each count must match the main database's count,
                ' which is 1 row each after Seed.
                Assert.Equal(Scalar(db.ConnectionString(), "SELECT COUNT(*) FROM " & table), Scalar(bak, "SELECT COUNT(*) FROM " & table))
            Next
            ' The window from 5 March 00:00 to 15 March 23:00 holds the 10:00 rows of days 5, 10
            ' and 15, which is 6 rows. Since the total is also 6, nothing from day 1 or day 20
            ' came across.
            Assert.Equal(6, Scalar(bak, "SELECT COUNT(*) FROM log WHERE [DateTime] BETWEEN @p0 AND @p1", New Date(2024, 3, 5), New Date(2024, 3, 15, 23, 0, 0)))
            Assert.Equal(6, Scalar(bak, "SELECT COUNT(*) FROM log"))
            Assert.Equal(3, Scalar(bak, "SELECT COUNT(*) FROM tblUserDetailedLog"))
            ' Move only copies: the main database still holds all 10 log rows.
            Assert.Equal(10, Scalar(db.ConnectionString(), "SELECT COUNT(*) FROM log"))

            ' A second Move to the same name replaces that database (the test's own pooled
            ' connections to it are closed first, as SINGLE_USER would close them on SQL Server).
            SqlConnection.ClearAllPools()
            ' 18 to 21 March takes only day 20, which is 2 log rows and 1 detailed row. These
            ' counts also rule out the earlier 6 and 3 rows still being there.
            MoveRange(New Date(2024, 3, 18), New Date(2024, 3, 21))
            Assert.Equal(2, Scalar(bak, "SELECT COUNT(*) FROM log"))
            Assert.Equal(1, Scalar(bak, "SELECT COUNT(*) FROM tblUserDetailedLog"))
        End Using
    End Sub

    ' Group, user, host, server and feature ids with a gap keep their ids (memberships point at them);
    ' the pings of the range and tblUserDetailedLogPrev rows with no checkout date are copied too.
    <Fact>
    Public Sub Move_KeepsGroupIdsPingsAndPrevRows()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Dim cs As String = db.ConnectionString()
            Seed(cs)
            ' Each group of statements makes id 2 the only live id in its table and points the
            ' memberships and junctions at it. For features, FeatA goes and FeatB keeps id 2. If
            ' Move renumbered rows from 1, the asserts on id 2 below would fail.
            For Each sql As String In {"INSERT INTO tblGroups (GroupName) VALUES ('G2')", "DELETE FROM tblGroups WHERE GroupName = 'G1'", "UPDATE tblUserNameGroup SET GroupId = 2",
                                       "INSERT INTO tblHostGroups (HostGroupName) VALUES ('HG2')", "DELETE FROM tblHostGroups WHERE HostGroupName = 'HG1'", "UPDATE tblUserNameHostGroup SET HostGroupId = 2",
                                       "INSERT INTO tblUserDetails (UserName) VALUES ('bob')", "DELETE FROM tblUserDetails WHERE UserName = 'alice'", "UPDATE tblUserNameGroup SET UserName = 2",
                                       "INSERT INTO tblHostDetails (HostName) VALUES ('host2')", "DELETE FROM tblHostDetails WHERE HostName = 'host1'", "UPDATE tblUserNameHostGroup SET HostName = 2",
                                       "INSERT INTO tblServerNames (ServerName) VALUES ('srv2')", "DELETE FROM tblServerNames WHERE ServerName = 'srv1'", "UPDATE tblServerGroupsJunction SET ServerName = 2",
                                       "DELETE FROM tblAppName WHERE AppName = 'FeatA'", "UPDATE tblAppGroupsJunction SET AppName = 2"}
                Scalar(cs, sql)
            Next
            ' Pings at 11:00 on days 1, 5 and 10. The 4 to 16 March range takes days 5 and 10,
            ' which are the 2 pings expected in the new database.
            For Each d As Integer In {1, 5, 10}
                Scalar(cs, "INSERT INTO tblPingedHosts (ServerName, UserName, UserHost, AppName, PingDate, PingResult) VALUES ('srv1', 'alice', 'host1', 'FeatA', @p0, 'ok')", New DateTime(2024, 3, d, 11, 0, 0))
            Next
            ' The checkout time carries 250 milliseconds, so the exact comparison below also
            ' checks that the copy keeps the time to the millisecond.
            Dim checkout As New DateTime(2024, 3, 6, 9, 30, 0, 250)
            ' This row has no CheckedOutDate, so the column is left null. It must still be copied,
            ' which makes 2 prev rows together with the row below.
            Scalar(cs, "INSERT INTO tblUserDetailedLogPrev (ServerName, UserName, UserHost, AppName, DateField, LicHandle) VALUES ('srv1', 'alice', 'host1', 'FeatA', @p0, 7)", New Date(2024, 3, 5))
            Scalar(cs, "INSERT INTO tblUserDetailedLogPrev (ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle) VALUES ('srv1', 'alice', 'host1', 'FeatA', @p0, @p1, 8)", New Date(2024, 3, 6), checkout)
            Ctl(Of TextBox)(f, "txtBackupDBName").Text = "FlexReportBak"
            Ctl(Of DateTimePicker)(f, "DateTimePicker1").Value = New Date(2024, 3, 4)
            Ctl(Of DateTimePicker)(f, "DateTimePicker2").Value = New Date(2024, 3, 16)
            ' This is not a Using block. The answers are disposed right after the click, and Seen
            ' is still read at the end of the test.
            Dim answers As New ModalAnswers(OKs(60))
            Ctl(Of Button)(f, "ButtonMove").PerformClick()
            answers.Dispose()
            Dim bak As String = db.ConnectionString("FlexReportBak")
            ' Each id is 2, as in the main database, and not renumbered to 1.
            Assert.Equal(2, Scalar(bak, "SELECT GroupId FROM tblGroups WHERE GroupName = 'G2'"))
            Assert.Equal(2, Scalar(bak, "SELECT HostGroupId FROM tblHostGroups WHERE HostGroupName = 'HG2'"))
            Assert.Equal({2, 2, 2, 2}, {Scalar(bak, "SELECT UserID FROM tblUserDetails WHERE UserName = 'bob'"), Scalar(bak, "SELECT HostID FROM tblHostDetails WHERE HostName = 'host2'"),
                                        Scalar(bak, "SELECT ServerID FROM tblServerNames WHERE ServerName = 'srv2'"), Scalar(bak, "SELECT AppID FROM tblAppName WHERE AppName = 'FeatB'")})
            Assert.Equal(2, Scalar(bak, "SELECT COUNT(*) FROM tblPingedHosts"))
            Assert.Equal(2, Scalar(bak, "SELECT COUNT(*) FROM tblUserDetailedLogPrev"))
            Assert.Equal(checkout, Scalar(bak, "SELECT CheckedOutDate FROM tblUserDetailedLogPrev WHERE LicHandle = 8"))
            Assert.Equal({"Before proceeding stop all FENROTOR services and start them after ready.", "Ready.!"}, answers.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub Delete_RemovesTheDateRangeFromTheMainDatabase()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Dim cs As String = db.ConnectionString()
            Seed(cs)
            ' Ticking the box turns ButtonMove into Delete. The same button then removes the range
            ' from the main database instead of copying it.
            Ctl(Of CheckBox)(f, "CheckBoxDelete").Checked = True
            Assert.Equal("Delete", Ctl(Of Button)(f, "ButtonMove").Text)
            Ctl(Of DateTimePicker)(f, "DateTimePicker1").Value = New Date(2024, 3, 4)
            Ctl(Of DateTimePicker)(f, "DateTimePicker2").Value = New Date(2024, 3, 16)
            Using answers As New ModalAnswers(OKs(20))
                Ctl(Of Button)(f, "ButtonMove").PerformClick()
                ' Delete adds a confirmation message between the warning and the closing message.
                Assert.Equal({"Before proceeding stop all FENROTOR services and start them after ready.", "Press OK if you want to delete data between these dates permanently", "Ready.!"}, answers.Seen)
            End Using
            ' 4 to 16 March removes days 5, 10 and 15, which is 6 of the 10 log rows, leaving days
            ' 1 and 20. The detailed log goes from 5 rows to 2.
            Assert.Equal(4, Scalar(cs, "SELECT COUNT(*) FROM log"))
            Assert.Equal(0, Scalar(cs, "SELECT COUNT(*) FROM log WHERE [DateTime] BETWEEN @p0 AND @p1", New Date(2024, 3, 4), New Date(2024, 3, 16)))
            Assert.Equal(2, Scalar(cs, "SELECT COUNT(*) FROM tblUserDetailedLog"))
        End Using
    End Sub

    <Fact>
    Public Sub Button2_ShowsSizeDatesAndFeatures()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Seed(db.ConnectionString())
            ' Button2 must show no message at all; all of its results appear in the window's
            ' controls.
            Using answers As New ModalAnswers(OKs(5))
                Ctl(Of Button)(f, "Button2").PerformClick()
                Assert.Empty(answers.Seen)
            End Using
            ' The size has two decimals of megabytes. The separator may be a dot or a comma, since
            ' it follows the current culture.
            Assert.Matches("^File Size: \d+[.,]\d\d MB$", Ctl(Of Label)(f, "LabelFileSize1").Text)
            ' The range spans the first and last seeded days, written in the current culture's
            ' short date format, the same format the labels use.
            Dim range As String = New Date(2024, 3, 1).ToShortDateString() & " to " & New Date(2024, 3, 20).ToShortDateString()
            Assert.Equal("Log data from: " & range, Ctl(Of Label)(f, "LabelLogData").Text)
            Assert.Equal("Detailed Log data from: " & range, Ctl(Of Label)(f, "LabelDetailedLogData").Text)
            ' Button2 also moves both pickers to the first and last log dates; only the date part
            ' is checked.
            Assert.Equal(New Date(2024, 3, 1), Ctl(Of DateTimePicker)(f, "DateTimePicker1").Value.Date)
            Assert.Equal(New Date(2024, 3, 20), Ctl(Of DateTimePicker)(f, "DateTimePicker2").Value.Date)
            ' Both feature names are listed, in this order, including FeatB, whose rows show no
            ' use.
            Assert.Equal({"FeatA", "FeatB"}, Ctl(Of CheckedListBox)(f, "CheckedListBoxApplications").Items.Cast(Of String)())
        End Using
    End Sub

    ' Missing inputs and Cancel stop Button1, Move and Delete before they change anything; Update
    ' information on a missing Access file only says so.
    <Fact>
    Public Sub MissingInputsAndCancelChangeNothing()
        Using db As New SqlServerStandIn(), f = SqlForm(db)
            Dim cs As String = db.ConnectionString()
            Seed(cs)
            ' Counted before the clicks, so the assert at the end shows that Move with no new name
            ' created no database.
            Dim databases As Object = Scalar(cs, "SELECT COUNT(*) FROM sys.databases")
            Dim OK As Action(Of Form) = ModalAnswers.Press(DialogResult.OK)
            Dim Cancel As Action(Of Form) = ModalAnswers.Press(DialogResult.Cancel)
            ' Eight answers for eight messages, in order. Move with no new name gets OK to the
            ' warning and OK to the name prompt. Button1 with no backup folder gets the same. The
            ' first Delete gets Cancel at the warning and stops. The second Delete gets OK, then
            ' Cancel at the confirmation. Button2 on the missing Access file gets OK.
            Using answers As New ModalAnswers(OK, OK, OK, OK, Cancel, OK, Cancel, OK)
                Ctl(Of Button)(f, "ButtonMove").PerformClick()
                Ctl(Of Button)(f, "Button1").PerformClick()
                Ctl(Of CheckBox)(f, "CheckBoxDelete").Checked = True
                Ctl(Of Button)(f, "ButtonMove").PerformClick()
                Ctl(Of Button)(f, "ButtonMove").PerformClick()
                Ctl(Of RadioButton)(f, "rbtnDBAccess").Checked = True
                ' Points the Access path at a file that does not exist, so Button2 only reports
                ' it.
                Ctl(Of TextBox)(f, "TextBoxMain").Text = Path.Combine(db.DataFolder, "Missing.mdb")
                Ctl(Of Button)(f, "Button2").PerformClick()
                Assert.Equal({"Before proceeding stop all FENROTOR services and start them after ready.", "Enter the New DB Name ",
                              "Before proceeding stop all FENROTOR services and start them after ready.", "Please select the backup file location",
                              "Before proceeding stop all FENROTOR services and start them after ready.",
                              "Before proceeding stop all FENROTOR services and start them after ready.", "Press OK if you want to delete data between these dates permanently",
                              "This file doesn't exist:" & vbCrLf & Path.Combine(db.DataFolder, "Missing.mdb")}, answers.Seen)
            End Using
            ' After all these clicks nothing has changed: the same number of databases, all 10 log
            ' rows and all 5 detailed rows.
            Assert.Equal(databases, Scalar(cs, "SELECT COUNT(*) FROM sys.databases"))
            Assert.Equal(10, Scalar(cs, "SELECT COUNT(*) FROM log"))
            Assert.Equal(5, Scalar(cs, "SELECT COUNT(*) FROM tblUserDetailedLog"))
        End Using
    End Sub

    ' The fields saved by one window are read back by the next, which shows the database's
    ' information; an Access path to a missing file is read back without a message.
    <Fact>
    Public Sub SavedSettingsComeBackInANewWindow()
        Using db As New SqlServerStandIn()
            Seed(db.ConnectionString())
            ' The first window sets its fields through SqlForm, plus a backup folder, and is then
            ' closed by Using. Only what it saved reaches the next window.
            Using f = SqlForm(db)
                Ctl(Of TextBox)(f, "txtSQLBkpLoc").Text = db.DataFolder
            End Using
            ' The password is not kept in clear.
            Assert.NotEqual("sa", Registry.GetValue(RegKey, "SQLDBPwd", Nothing))
            Dim mdb As String = Path.Combine(db.DataFolder, "Missing.mdb")
            ' The second window opens with no message and shows all five fields as saved, password
            ' included. It also shows the log range, so it reads the database when it opens.
            Using answers As New ModalAnswers(OKs(5)), f As New BrisaNex.Form1()
                f.Show()
                Assert.Empty(answers.Seen)
                Assert.True(Ctl(Of RadioButton)(f, "rbtnDBSQL").Checked)
                Assert.Equal({db.Server, SqlServerStandIn.Database, "sa", "sa", db.DataFolder},
                             {"txtServerName", "txtDBName", "txtUsrId", "txtUsrPwd", "txtSQLBkpLoc"}.Select(Function(n) Ctl(Of TextBox)(f, n).Text))
                Assert.Equal("Log data from: " & New Date(2024, 3, 1).ToShortDateString() & " to " & New Date(2024, 3, 20).ToShortDateString(), Ctl(Of Label)(f, "LabelLogData").Text)
                Assert.Matches("^File Size: \d+[.,]\d\d MB$", Ctl(Of Label)(f, "LabelFileSize1").Text)
                ' The switch to Access, with a path to a missing file, is saved for the third
                ' window. That window then opens without any message about the file.
                Ctl(Of RadioButton)(f, "rbtnDBAccess").Checked = True
                Ctl(Of TextBox)(f, "TextBoxMain").Text = mdb
            End Using
            Using answers As New ModalAnswers(OKs(5)), f As New BrisaNex.Form1()
                f.Show()
                Assert.Empty(answers.Seen)
                Assert.True(Ctl(Of RadioButton)(f, "rbtnDBAccess").Checked)
                ' The SQL server name and the backup folder are still there after the switch to
                ' Access.
                Assert.Equal({mdb, db.Server, db.DataFolder}, {"TextBoxMain", "txtServerName", "txtSQLBkpLoc"}.Select(Function(n) Ctl(Of TextBox)(f, n).Text))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BrowseCheckAllSwitchTypeSaveSettingsAndExit()
        ' This test uses no database; it works only with the registry setup, the file dialogs and
        ' the controls.
        TestRegistry.Use()
        ' A fresh folder for each run, removed in Finally whether or not the asserts pass.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "brisanex-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim mdb As String = Path.Combine(folder, "Main.mdb")
        Dim bak As String = Path.Combine(folder, "Backup.mdb")
        ' An empty file, so the chosen main path exists on disk.
        File.WriteAllText(mdb, "")
        Try
            Using f As New BrisaNex.Form1()
                f.Show()
                Ctl(Of RadioButton)(f, "rbtnDBAccess").Checked = True
                ' The two dialog answers are used in order: Button3 picks the main file and
                ' Button4 picks the backup file.
                Using answers As New ModalAnswers(ModalAnswers.ChooseFiles(mdb), ModalAnswers.ChooseFiles(bak))
                    Ctl(Of Button)(f, "Button3").PerformClick()
                    Ctl(Of Button)(f, "Button4").PerformClick()
                End Using
                Assert.Equal(mdb, Ctl(Of TextBox)(f, "TextBoxMain").Text)
                Assert.Equal(bak, Ctl(Of TextBox)(f, "TextBoxBackup").Text)
                ' Picking the main file saves its path and the MSAccess database type at once,
                ' with no separate save step.
                Assert.Equal(mdb, Registry.GetValue(RegKey, "MDBDBA", Nothing))
                Assert.Equal("MSAccess", Registry.GetValue(RegKey, "DBType", Nothing))

                Dim list = Ctl(Of CheckedListBox)(f, "CheckedListBoxApplications")
                ' Items are added by hand because there is no database. The context menu's items
                ' then check all of them and uncheck all of them.
                list.Items.AddRange({"FeatA", "FeatB"})
                list.ContextMenuStrip.Items("SelectAllToolStripMenuItem").PerformClick()
                Assert.Equal(2, list.CheckedItems.Count)
                list.ContextMenuStrip.Items("DeseToolStripMenuItem").PerformClick()
                Assert.Equal(0, list.CheckedItems.Count)

                ' Choosing SQL enables the SQL group, disables the Access group and saves MSSQL.
                ' Text typed into the server and backup-folder boxes is saved as it changes, with
                ' the folder stored under MDFDBA.
                Ctl(Of RadioButton)(f, "rbtnDBSQL").Checked = True
                Assert.True(Ctl(Of GroupBox)(f, "grpBoxSQL").Enabled)
                Assert.False(Ctl(Of GroupBox)(f, "grpBoxAccess").Enabled)
                Ctl(Of TextBox)(f, "txtServerName").Text = "dbhost"
                Ctl(Of TextBox)(f, "txtSQLBkpLoc").Text = folder
                Assert.Equal("MSSQL", Registry.GetValue(RegKey, "DBType", Nothing))
                Assert.Equal("dbhost", Registry.GetValue(RegKey, "SQLServerName", Nothing))
                Assert.Equal(folder, Registry.GetValue(RegKey, "MDFDBA", Nothing))

                ' ButtonExit closes the window, which also disposes it.
                Ctl(Of Button)(f, "ButtonExit").PerformClick()
                Assert.True(f.IsDisposed)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
