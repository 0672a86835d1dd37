' Archives license-usage data from a main Jet database file into a second database file, can purge
' a date range of it from the main file, then compacts the main file in place. With the SQL option
' selected, the click hands off to CreateAndCopyNewTables and no file step runs. Otherwise one
' command on the main connection runs every statement: reference tables are copied whole, log
' tables only for the checked applications and picked dates, each copy first appending and then
' falling back to creating the table. A flag set by failed log copies gates the deletes, and
' compaction writes a new file that is swapped in under the main name.
Imports System.IO
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs start to finish on the UI thread, so each prompt blocks until answered. The steps run
    ''' in a fixed order: copy, delete, release the main connection, index a new backup file, then
    ''' compact and swap. Later steps read flags set by earlier ones (bCopyFailed, DBCreated,
    ''' bCompacted).
    ''' </summary>
    Private Sub ButtonMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMove.Click
        ' The SQL branch is chosen by the button's caption, so a caption other than Move or Delete
        ' lets a click with the SQL option fall through to the file-based path below.
        Dim clickedButton As Button = CType(sender, Button)
        Dim strMove As String = "Move"
        Dim strDelete As String = "Delete"
        Dim targetdbname As String = String.Empty
        ' Trimmed so a name made only of spaces counts as empty; it is checked only for the Move
        ' caption of the SQL path.
        targetdbname = txtBackupDBName.Text.Trim()
        Dim DBCreated As Boolean
        If MessageBox.Show("Before proceeding stop all FENROTOR services and start them after ready.", _
                                   "FENROTOR FlexReport", MessageBoxButtons.OKCancel) = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Both matching SQL branches end in Exit Sub, so nothing below runs for them; Move refuses
        ' an empty new name, Delete does not ask for one.
        If rbtnDBSQL.Checked Then
            If clickedButton.Text.Equals(strMove, StringComparison.OrdinalIgnoreCase) Then
                If Not String.IsNullOrEmpty(targetdbname) Then
                    Call CreateAndCopyNewTables()
                    Exit Sub
                Else
                    MsgBox("Enter the New DB Name ")
                    Exit Sub
                End If
            ElseIf clickedButton.Text.Equals(strDelete, StringComparison.OrdinalIgnoreCase) Then
                ' Delete calls the same routine as Move without looking at the name box.
                Call CreateAndCopyNewTables()
                Exit Sub
            End If
        End If

        ' Compares the two text boxes exactly as typed, letter case included.
        If TextBoxMain.Text = TextBoxBackup.Text Then
            MsgBox("The Main database and the Backup database must be different", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Dim strMDBFile As String = TextBoxMain.Text
        ' Only the main file has to exist; a missing backup file is created further down.
        If File.Exists(strMDBFile) = False Then
            MsgBox("This file doesn't exist:" & vbCrLf & strMDBFile & vbCrLf & "Locate the database." _
                   , MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        Dim strWhereAppName As String = ""
        ' Builds the list used inside every IN (...) filter. Example: checked items App1 and
        ' O'Brien give 'App1','O''Brien', and TrimEnd drops the trailing comma; doubling the quote
        ' keeps the literal valid in Jet SQL.
        If CheckedListBoxApplications.CheckedItems.Count > 0 Then
            Dim SoggettoCheckBox As String
            For Each SoggettoCheckBox In CheckedListBoxApplications.CheckedItems
                strWhereAppName += "'" & SoggettoCheckBox.Replace("'", "''") & "',"
            Next
            strWhereAppName = strWhereAppName.TrimEnd(",")
        Else
            ' At least one application is required even if only reference tables would be copied,
            ' because this check comes before any check box is read.
            MsgBox("No applications selected", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If


        ' After this line the only Exit Sub is the delete confirmation below, which restores the
        ' cursor itself.
        Me.Cursor = Cursors.WaitCursor

        ' The .bak copy sits next to the main file, e.g. lic.mdb gives lic.mdb.bak. An earlier
        ' .bak is deleted first with every error ignored, a missing file included; a failed copy
        ' only shows a message and the run goes on without a backup.
        If MsgBox("Do you want to create a backup file named as below?" & vbCrLf _
           & strMDBFile & ".bak", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                My.Computer.FileSystem.DeleteFile(strMDBFile + ".bak")
            Catch ex As Exception
            End Try
            Try
                My.Computer.FileSystem.CopyFile(strMDBFile, strMDBFile & ".bak", True)
            Catch ex As Exception
                MsgBox("Problem with creating backup: " & ex.ToString)
            End Try
        End If

        ' A missing backup file is created empty through ADOX and its catalog connection closed at
        ' once so the INSERT ... IN statements can open it. DBCreated stays False for an existing
        ' file, which later limits index creation to files made in this run.
        If Not File.Exists(TextBoxBackup.Text) Then
            Dim cat As New ADOX.Catalog
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & TextBoxBackup.Text & ";" _
                & "Jet OLEDB:Engine Type=5")
            cat.ActiveConnection.Close()
            Console.WriteLine("Database Created Successfully")
            DBCreated = True
        End If

        ' One connection and one command serve every copy and delete on the main file; each
        ' statement only replaces CommandText.
        Dim cn As OleDbConnection = ADONET_OpenDB(strMDBFile)

        Dim mycmd As New OleDbCommand
        mycmd.Connection = cn
        ' Starts False and is set only when both the append and the create attempt for a log table
        ' fail; the reference tables never set it.
        Dim bCopyFailed As Boolean

        ' Copying runs only while the delete box is clear, so a run with that box checked writes
        ' nothing to the backup file.
        If CheckBoxDelete.Checked = False Then

            ' Every table copy below uses two steps: INSERT INTO ... IN appends to a table that
            ' already exists in the backup file, and if that throws, SELECT ... INTO ... IN
            ' creates the table there. Errors with the code tested below get no message; any other
            ' error is shown, and the create is tried either way.
            Dim NomeTabella As String = "tblAppName"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                ' A failure of the create that follows is only reported and does not touch
                ' bCopyFailed.
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    ' Creating a table fails when one of that name already exists in the backup
                    ' file, so this step succeeds only when the table was missing there.
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            ' Grouping on all seven selected columns collapses rows identical in all of them, so
            ' three identical denial rows in the main file arrive as one row.
            NomeTabella = "tblDeniedUserLog"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials FROM " & NomeTabella & " GROUP BY UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials"
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    ' The create keeps the same grouping, so a newly made backup table also starts
                    ' without those duplicates.
                    mycmd.CommandText = "SELECT UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella & " GROUP BY UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials"
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            ' The append names only GroupName, GroupDescription and MaxLic, so other columns of an
            ' existing backup table get their defaults, while the create fallback copies every
            ' column with .*.
            NomeTabella = "tblGroups"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT GroupName,GroupDescription,MaxLic FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            ' tblHostGroups through tblHostDetails are copied whole with SELECT *; nothing checks
            ' which rows an existing backup table already holds, so a repeated run appends the
            ' same rows again wherever the table accepts them.
            NomeTabella = "tblHostGroups"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblServerNames"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblUserNameGroup"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblUserNameHostGroup"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblAppGroups"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblAppGroupsJunction"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblServerGroups"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblServerGroupsJunction"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblWildcard"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblProjects"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblUserDetails"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try

            NomeTabella = "tblHostDetails"

            Try
                mycmd.CommandText = "INSERT INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' SELECT * FROM " & NomeTabella
                mycmd.ExecuteNonQuery()
            Catch ex As OleDbException
                If ex.ErrorCode <> &H80040E37 Then
                    MsgBox("INSERT INTO " & NomeTabella & ": " & ex.Message)
                End If
                Try
                    mycmd.CommandText = "SELECT " & NomeTabella & ".* INTO " & NomeTabella & " IN '" & TextBoxBackup.Text & "' FROM " & NomeTabella
                    mycmd.ExecuteNonQuery()
                Catch ex2 As Exception
                    MsgBox("SELECT " & NomeTabella & ".* INTO: " & ex2.Message)
                End Try
            End Try


            ' CheckBox1 selects the log table. The start is the first picker's date and the end is
            ' the second picker's date with 23:59:59 added, so picking the 1st and the 3rd keeps
            ' rows through the last second of the 3rd; MakeUSDate is used because Jet reads #...#
            ' literals month first.
            If CheckBox1.Checked = True Then

                Try
                    ' HAVING may test AppName and DateTime because both are grouping columns, and
                    ' the grouping drops exact duplicate rows.
                    mycmd.CommandText = "INSERT INTO log IN '" & TextBoxBackup.Text & "' SELECT ServerName, DateTime, AppName, MaxLic, UsedLic, Linger FROM log GROUP BY ServerName, DateTime, AppName, MaxLic, UsedLic, Linger HAVING AppName IN (" _
                        & strWhereAppName & ")" _
                        & " AND (((DateTime) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                    mycmd.ExecuteNonQuery()
                Catch ex As OleDbException
                    If ex.ErrorCode <> &H80040E37 Then
                        MsgBox("INSERT INTO log: " & ex.Message)
                    End If
                    Try
                        mycmd.CommandText = "SELECT ServerName, DateTime, AppName, MaxLic, UsedLic, Linger INTO log IN '" & TextBoxBackup.Text & "' FROM log GROUP BY ServerName, DateTime, AppName, MaxLic, UsedLic, Linger HAVING AppName IN (" _
                                            & strWhereAppName & ")" _
                                            & " AND  (((DateTime) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                        mycmd.ExecuteNonQuery()
                    Catch ex2 As Exception
                        MsgBox("SELECT log.* INTO: " & ex2.Message)
                        ' Only this double failure, append and create both failing, stops the
                        ' later deletes.
                        bCopyFailed = True
                    End Try
                End Try
            End If

            'if the user in tblUserDetailedLog lasted the connection of more than a day it has the same lichandle in two days
            'its duplicate will be eliminated and the check out time will be on the following day
            If CheckBox2.Checked = True Then

                ' Both detail tables use the same application filter with the dates applied to
                ' DateField, without grouping, so each matching row goes over unchanged.
                Try
                    mycmd.CommandText = "INSERT INTO tblUserDetailedLog IN '" & TextBoxBackup.Text & "' SELECT * FROM tblUserDetailedLog WHERE AppName IN (" _
                        & strWhereAppName & ")" _
                        & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                    mycmd.ExecuteNonQuery()
                Catch ex As OleDbException
                    If ex.ErrorCode <> &H80040E37 Then
                        MsgBox("INSERT INTO tblUserDetailedLog: " & ex.Message)
                    End If
                    Try
                        mycmd.CommandText = "SELECT tblUserDetailedLog.* INTO tblUserDetailedLog IN '" & TextBoxBackup.Text & "' FROM tblUserDetailedLog WHERE AppName IN (" _
                            & strWhereAppName & ")" _
                            & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                        mycmd.ExecuteNonQuery()
                    Catch ex2 As Exception
                        MsgBox("SELECT tblUserDetailedLog.* INTO: " & ex2.Message)
                        bCopyFailed = True
                    End Try
                End Try

                Try
                    ' The Prev table has its own attempt, so it can succeed or fail apart from the
                    ' table above, yet either failure sets the one shared flag.
                    mycmd.CommandText = "INSERT INTO tblUserDetailedLogPrev IN '" & TextBoxBackup.Text & "' SELECT * FROM tblUserDetailedLogPrev WHERE AppName IN (" _
                        & strWhereAppName & ")" _
                        & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                    mycmd.ExecuteNonQuery()
                Catch ex As OleDbException
                    If ex.ErrorCode <> &H80040E37 Then
                        MsgBox("INSERT INTO tblUserDetailedLogPrev: " & ex.Message)
                    End If
                    Try
                        mycmd.CommandText = "SELECT tblUserDetailedLogPrev.* INTO tblUserDetailedLogPrev IN '" & TextBoxBackup.Text & "' FROM tblUserDetailedLogPrev WHERE AppName IN (" _
                            & strWhereAppName & ")" _
                            & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                        mycmd.ExecuteNonQuery()
                    Catch ex2 As Exception
                        MsgBox("SELECT tblUserDetailedLogPrev.* INTO: " & ex2.Message)
                        bCopyFailed = True
                    End Try
                End Try
            End If
        End If


        ' The DELETE statements below run whether or not this box is checked. The box only skips
        ' the copy above and asks for confirmation before deleting. When a copy failed in both
        ' tries, nothing is deleted.
        If CheckBoxDelete.Checked = True Then
            ' Button2 as default makes Enter pick Cancel. Cancel releases the main connection and
            ' restores the cursor before leaving, so indexing, compaction and renaming do not run.
            If MessageBox.Show("Press OK if you want to delete data between these dates permanently", "Warning", MessageBoxButtons.OKCancel, _
                                 MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = _
                                 DialogResult.Cancel Then

                Me.Cursor = Cursors.Default
                ADONET_CloseDB(cn)
                Exit Sub
            End If
        End If

        ' upper bound continues to 23:59:59
        If CheckBox1.Checked And Not bCopyFailed Then
            Try
                ' bCopyFailed is one flag for all log tables, so a failed detail-table copy also
                ' blocks this delete, and the reverse holds below. The predicate on AppName and
                ' DateTime matches the one used for copying, so the rows removed are those that
                ' were copied.
                mycmd.CommandText = "DELETE * FROM log WHERE AppName IN (" _
                    & strWhereAppName & ")" _
                    & " AND  (((DateTime) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                ' A failed delete is only shown; compaction and the swap still follow.
                MsgBox(ex.Message)
            End Try
        End If
        ' The two detail tables are deleted in separate Try blocks, so an error on the first still
        ' lets the second run.
        If CheckBox2.Checked And Not bCopyFailed Then
            Try
                mycmd.CommandText = "DELETE * FROM tblUserDetailedLog WHERE AppName IN (" _
                    & strWhereAppName & ")" _
                    & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Try
                mycmd.CommandText = "DELETE * FROM tblUserDetailedLogPrev WHERE AppName IN (" _
                    & strWhereAppName & ")" _
                    & " AND  (((DateField) Between #" & MakeUSDate(DateTimePicker1.Value) & "# And #" & MakeUSDate(DateTimePicker2.Value) & " 23:59:59#))"
                mycmd.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If


        ' The main connection is released before the backup file is opened and before compaction
        ' reads the main file.
        ADONET_CloseDB(cn)

        ' Indexes go only into a backup file made in this run, since tables created by SELECT ...
        ' INTO carry no index. WITH PRIMARY makes each index the primary key; when the table was
        ' not copied in this run or the key cannot be built, the statement fails and only a
        ' message appears.
        If DBCreated = True Then
            Try
                Dim cnBackupDB As OleDbConnection = ADONET_OpenDB(TextBoxBackup.Text)
                Dim mycmdBackup As New OleDbCommand
                mycmdBackup.Connection = cnBackupDB
                Try
                    ' DateTime is bracketed because it is also a Jet type name.
                    mycmdBackup.CommandText = "CREATE INDEX defindex ON log (ServerName, [DateTime], AppName) WITH PRIMARY"
                    mycmdBackup.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox("Unable to create defIndex on log table")
                End Try

                Try
                    ' The key spans seven columns, so two detail rows clash only when all seven
                    ' match; one LicHandle recorded under two DateField values stays as two rows.
                    mycmdBackup.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate," _
                    & "LicHandle) WITH PRIMARY"
                    mycmdBackup.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox("Unable to create defIndex on tblUserDetailedLog table")
                End Try
                ADONET_CloseDB(cnBackupDB)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If

        ' ChangeExtension with Nothing strips the extension, so C:\data\lic.mdb yields
        ' C:\data\lic_compacted.mdb. A leftover file of that name is removed first because
        ' CompactDatabase will not write over an existing destination.
        Dim sNewNameDB As String = Path.ChangeExtension(strMDBFile, Nothing) & "_compacted.mdb"
        Dim bCompacted As Boolean

        Try
            If File.Exists(sNewNameDB) = True Then
                My.Computer.FileSystem.DeleteFile(sNewNameDB)
            End If
            'compact the database MDB after tables removed
            Dim jetEngine As New JRO.JetEngine
            Dim sCompactDB As String = "Provider=Microsoft.Jet.OLEDB.4.0;" _
                                        & "Data Source=" & strMDBFile & ""
            Dim sDestDB As String = "Provider=Microsoft.Jet.OLEDB.4.0;" _
                                        & "Data Source=" & sNewNameDB & ";" _
                                        & "Jet OLEDB:Engine Type=5"
            ' bCompacted turns True only after this call returns, so any error here leaves the
            ' main file in place and skips the rename block.
            jetEngine.CompactDatabase(sCompactDB, (sDestDB))
            bCompacted = True

        Catch ex As Exception
            MsgBox("Problem to compact the database")
        End Try

        Try
            ' Without a compacted copy the main file stays where it is.
            If Not bCompacted Then Exit Try
            ' The swap renames the main file to lic_old.mdb, renames the compacted copy to the
            ' main name, then deletes the _old file; RenameFile takes a bare name, hence GetName.
            ' If the second rename throws, the catch reports it and the data stays under the _old
            ' name, since the delete is skipped.
            Dim sOldNameDB As String = Path.ChangeExtension(strMDBFile, Nothing) & "_old.mdb"

            If File.Exists(sOldNameDB) = True Then
                My.Computer.FileSystem.DeleteFile(sOldNameDB)
            End If
            'rename the old file
            My.Computer.FileSystem.RenameFile(strMDBFile, My.Computer.FileSystem.GetName(sOldNameDB))
            'rename the new file with original name
            My.Computer.FileSystem.RenameFile(sNewNameDB, My.Computer.FileSystem.GetName(strMDBFile))

            'delete the backup original file
            My.Computer.FileSystem.DeleteFile(sOldNameDB)

        Catch ex As Exception
            MsgBox("Problem to rename " & sNewNameDB & " to " & strMDBFile)
        End Try

        ' Reached on every path that gets this far, including runs where copying, deleting or
        ' compacting showed errors.
        refreshinfo(False)


        Me.Cursor = Cursors.Default
        ' Shown whatever happened before, so only the earlier messages tell whether every step
        ' succeeded.
        MsgBox("Ready!")

    End Sub

End Class
