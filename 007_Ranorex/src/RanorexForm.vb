''' <summary>
''' Imports a Ranorex license log into a reporting database. It runs unattended when started with a
''' log path and a server name as arguments, or interactively through a file dialog, and the process
''' ends after each run. Ranorex copies the log to a temp file and has RanorexReader parse it. It
''' then sorts the parsed sessions into row tables by which of the in and out times are present, and
''' picks an Access or SQL Server target from the configured default connection string name.
''' AppendToMDB or AppendToSQLServer writes any summary rows and then the detailed rows in one
''' transaction, returning True only after the commit. The form fields carry the log path, server
''' name and open connection between these steps, and PingHosts reads the same connection fields.
''' </summary>
Public Class RanorexForm

    ''' <summary>
    ''' Path of the log to import; set from the first command-line argument or from the file dialog
    ''' before Ranorex reads it.
    ''' </summary>
    Dim sLogFileName As String
    ''' <summary>
    ''' Text before the '@' in PortAtServer; Ranorex sets it to "0" before building rows, so with
    ''' server "lic01" every row gets "0@lic01".
    ''' </summary>
    Dim sPort As String
    ''' <summary>
    ''' Server name written into each detailed row and after the '@' in PortAtServer; comes from the
    ''' second command-line argument or from TextBox1.
    ''' </summary>
    Dim sServer As String
    ''' <summary>
    ''' Access connection opened by Ranorex when the MDB connection string name is the default;
    ''' PingHosts checks this field first.
    ''' </summary>
    Dim cnn1 As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' SQL Server connection opened by Ranorex for either server connection string name; PingHosts
    ''' uses it only when cnn1 is Nothing.
    ''' </summary>
    Dim sqlConn As System.Data.SqlClient.SqlConnection

    ''' <summary>
    ''' Its ReadData returns a DataSet whose "Detailed" table supplies the Feature, UserName,
    ''' HostName, DateAndTimeIn, DateAndTimeOut, SessionId and LeasedCount columns read below.
    ''' </summary>
    Dim objRanorexRptLog As New RanorexReader.RanorexReader


    ''' <summary>
    ''' Lowers the priority of the processes named JalvaTo, then runs the import unattended when
    ''' exactly two arguments were given; otherwise the form stays open for Button1.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sArgs As String()

        Try
            'Change priority of tasks in this process
            Dim myProcessTasks() As Process
            Dim anotherProcessTask As Process
            ' GetProcessesByName returns an empty array when none is running, so the loop is
            ' skipped; if setting PriorityClass throws, the empty Catch swallows it and the
            ' remaining processes keep their priority.
            myProcessTasks = Process.GetProcessesByName("JalvaTo")
            For Each anotherProcessTask In myProcessTasks
                anotherProcessTask.PriorityClass = ProcessPriorityClass.BelowNormal
            Next
        Catch
        End Try

        'Get os command line parameters
        sArgs = Environment.GetCommandLineArgs()

        ' GetCommandLineArgs puts the executable path at index 0, so a length of 3 means two user
        ' arguments: the log path, then the server name.
        If sArgs.Length = 3 Then
            sLogFileName = sArgs(1)
            sServer = sArgs(2)

            ' The Boolean result is ignored, and End terminates the process whether the import
            ' succeeded or not, so failures show only in the error log.
            Ranorex()
            End
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The server name is read before the dialog opens, so whatever TextBox1 holds at click
        ' time is stamped into every row.
        sServer = TextBox1.Text

        ' CheckFileExists makes the dialog reject names of files that do not exist, so an OK
        ' result always carries an existing path.
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.Title = "Ranorex log file location"
        OpenFileDialog1.FileName = ""

        ' Cancelling leaves the form open. After a run, End closes the application, once "Ready" is
        ' acknowledged when the rows were stored.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            sLogFileName = OpenFileDialog1.FileName

            If Ranorex() Then MessageBox.Show("Ready")
            End
        End If

    End Sub

    ''' <summary>
    ''' Returns the result of the selected Append call; when the default connection string name
    ''' matches none of the three known names, no Append runs and the default False is returned. A
    ''' failed test connection raises an ApplicationException out of this method.
    ''' </summary>
    Public Function Ranorex() As Boolean
        'Initialize data objects
        'FeatureUsage table
        Dim dtFeatureUsage As New DataTable("FeatureUsage")
        ' Summary table for the Append methods; this method adds no rows to it, so their summary
        ' loops write nothing on this path.
        dtFeatureUsage.Columns.Add("PortAtServer")
        dtFeatureUsage.Columns.Add("Feature")
        dtFeatureUsage.Columns.Add("DateTime", Type.GetType("System.DateTime"))
        dtFeatureUsage.Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("UsedLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("FeatureStatus")

        Dim dtFeatureUsageTmp As New DataTable("FeatureUsage")
        dtFeatureUsageTmp = dtFeatureUsage.Clone()

        'DetailedLogTable table
        Dim dtDetailedLogTable As New DataTable("DetailedLogTable")
        ' Sessions with both an in time and an out time go here, and this table is what the Append
        ' calls below insert.
        dtDetailedLogTable.Columns.Add("PortAtServer") 'PortAtServer
        dtDetailedLogTable.Columns.Add("Server") 'VendorDaemon
        dtDetailedLogTable.Columns.Add("Port")
        dtDetailedLogTable.Columns.Add("UserName")
        dtDetailedLogTable.Columns.Add("UserHost")
        dtDetailedLogTable.Columns.Add("Display")
        dtDetailedLogTable.Columns.Add("Feature")
        dtDetailedLogTable.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTable.Columns.Add("Reserved")
        dtDetailedLogTable.Columns.Add("LicenseType")
        dtDetailedLogTable.Columns.Add("Licenses")
        dtDetailedLogTable.Columns.Add("LicenseSystem")

        'Create DetailedLogTable table for users returning licences
        Dim dtDetailedLogTableReturn As New DataTable("DetailedLogTable")
        ' Filled by the second pass below with sessions that have an out time but no in time; it
        ' adds CheckedOutDateOrg, which its clones below inherit.
        dtDetailedLogTableReturn.Columns.Add("PortAtServer") 'PortAtServer
        dtDetailedLogTableReturn.Columns.Add("Server") 'VendorDaemon
        dtDetailedLogTableReturn.Columns.Add("Port")
        dtDetailedLogTableReturn.Columns.Add("UserName")
        dtDetailedLogTableReturn.Columns.Add("UserHost")
        dtDetailedLogTableReturn.Columns.Add("Display")
        dtDetailedLogTableReturn.Columns.Add("Feature")
        dtDetailedLogTableReturn.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableReturn.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableReturn.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableReturn.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTableReturn.Columns.Add("Reserved")
        dtDetailedLogTableReturn.Columns.Add("LicenseType")
        dtDetailedLogTableReturn.Columns.Add("Licenses")
        dtDetailedLogTableReturn.Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
        dtDetailedLogTableReturn.Columns.Add("LicenseSystem")

        'DetailedLogTable table copy that stores the entries of users taking licences
        Dim dtDetailedLogTableAll As New DataTable("DetailedLogTable")
        ' Sessions with an in time but no out time go into this clone.
        dtDetailedLogTableAll = dtDetailedLogTableReturn.Clone
        Dim dtDetailedLogTableTmp As New DataTable("DetailedLogTable")
        dtDetailedLogTableTmp = dtDetailedLogTableReturn.Clone()
        Dim sTmpServerOutput() As String = Nothing

        Dim dtRanorexDetailed As DataTable = New DataTable()
        dtRanorexDetailed.Columns.Add("Feature")
        dtRanorexDetailed.Columns.Add("UserName")
        dtRanorexDetailed.Columns.Add("HostName")
        dtRanorexDetailed.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        Dim dtRanorexDetailed_Out As DataTable = New DataTable()
        dtRanorexDetailed_Out.Columns.Add("Feature")
        dtRanorexDetailed_Out.Columns.Add("UserName")
        dtRanorexDetailed_Out.Columns.Add("HostName")
        dtRanorexDetailed_Out.Columns.Add("Data_Out", Type.GetType("System.DateTime"))
        dtRanorexDetailed_Out.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        'Read Config/FENROTORFlexReport_Config.exe.config file
        Dim objXMLDoc As New Xml.XmlDocument()
        Dim objCfgSetting As New clsConfigurationSettings
        objCfgSetting.loadConfigDoc(objXMLDoc)
        ' Connection string entries are found under this node by their name attribute; the default
        ' name read next decides which entry is used.
        Dim node As Xml.XmlNode = objXMLDoc.SelectSingleNode("configuration/connectionStrings")

        Dim sMdbConnstr As String
        Dim sServerConnstr As String
        Dim sSqlConnstr As String

        'Get Ranorex connection
        Dim sConnstr As String = objCfgSetting.ReadDefaultConnectionString
        ' Only one of the three variables is assigned, according to the default name; the later
        ' branches test them in the order MDB, server, Connectionstring.
        If sConnstr = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            For Each nodee As Xml.XmlNode In node
                If nodee.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                    sMdbConnstr = nodee.Attributes("connectionString").Value
                    ' Keeps what follows ";Data Source=" (13 characters) and strips surrounding
                    ' double quotes; for example, Provider=X;Data Source="C:\data\flex.mdb" gives
                    ' C:\data\flex.mdb, the file path passed to MDB_OpenDB.
                    sMdbConnstr = sMdbConnstr.Substring(sMdbConnstr.IndexOf(";Data Source=") + 13).Trim(Chr(34))
                    Exit For
                End If
            Next

        ElseIf sConnstr = "ConnectionStringServer" Then
            For Each nodee As Xml.XmlNode In node
                If nodee.Attributes("name").Value = "ConnectionStringServer" Then
                    sServerConnstr = nodee.Attributes("connectionString").Value
                    sServerConnstr.Replace("MultipleActiveResultSets=True;", "")
                    'append the multiple result set argument  **  needed to run commands while a dr is open  **
                    If Not sServerConnstr.Contains("MultipleActiveResultSets") Then
                        sServerConnstr &= "MultipleActiveResultSets=True;"
                    End If
                    Try
                        ' Opens and at once closes a test connection so that a bad string fails
                        ' here, before the log is copied; the ApplicationException is not caught
                        ' in this method and reaches the event handler that called it.
                        Using cn As New SqlClient.SqlConnection(sServerConnstr)
                            cn.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If
            Next
        ElseIf sConnstr = "Connectionstring" Then
            For Each nodee As Xml.XmlNode In node
                If nodee.Attributes("name").Value = "Connectionstring" Then
                    sSqlConnstr = nodee.Attributes("connectionString").Value
                    sSqlConnstr.Replace("MultipleActiveResultSets=True;", "")
                    'append the multiple result set argument  **  needed to run commands while a dr is open  **
                    If Not sSqlConnstr.Contains("MultipleActiveResultSets") Then
                        sSqlConnstr &= "MultipleActiveResultSets=True;"
                    End If
                    Try
                        Using cn As New SqlClient.SqlConnection(sSqlConnstr)
                            cn.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If
            Next
        End If

        Dim sqlcmd As New SqlClient.SqlCommand
        ' Captured once before reading and passed to the Append methods as the starting timestamp,
        ' which they overwrite row by row.
        Dim TimeStamp As DateTime = Now

        Try
            Dim serverPort As Long
            serverPort = 0

            'Check input file type
            Dim iLogType As Integer = 0
            Dim sLogFile As String = sLogFileName
            Select Case iLogType
                Case 0
                    If IO.File.Exists(sLogFile) Then
                        ' GetValue returns the default "" when the value is missing, and in VB
                        ' comparing a String with Nothing is True for "", so a missing setting
                        ' falls back to the system temp folder.
                        Dim tempPath As String = CStr(My.Computer.Registry.GetValue(sRegLoc, "temp", ""))
                        If tempPath = Nothing Then
                            tempPath = IO.Path.GetTempPath()
                        Else
                            ' Expands variables such as %TEMP%, resolves the result to a full path
                            ' and forces exactly one trailing backslash, so "D:\work" and
                            ' "D:\work\" both become "D:\work\" before the file name is appended.
                            tempPath = IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd("\"c) & "\"
                        End If
                        tempPath &= "Ranorexdata.log"

                        'ReadData file
                        Try
                            ' Clearing the attributes and deleting an earlier copy first lets a
                            ' read-only leftover be replaced; each step logs its error and carries
                            ' on.
                            If IO.File.Exists(tempPath) Then
                                IO.File.SetAttributes(tempPath, IO.FileAttributes.Normal)
                            End If
                        Catch ex As Exception
                            DebugLog(Now & " Debug log (ProcessRanorex) SetAttributes error: " & ex.Message)
                        End Try
                        Try
                            If IO.File.Exists(tempPath) Then
                                My.Computer.FileSystem.DeleteFile(tempPath)
                            End If
                        Catch ex As Exception
                            DebugLog(Now & " Debug log (ProcessRanorex) DeleteFile error: " & ex.Message)
                        End Try
                        Try
                            ' Parsing a copy leaves the original log untouched while it is read; a
                            ' failed copy is the only step here that also goes to the error log.
                            My.Computer.FileSystem.CopyFile(sLogFile, tempPath, True)
                        Catch ex As Exception
                            DebugLog(Now & " Debug log (ProcessRanorex) CopyFile error: " & ex.Message)
                            ErrLog(Now & " Error in ProcessRanorex CopyFile error: " & ex.Message)
                        End Try
                        ' The copy keeps the attributes of the source, so a read-only log would
                        ' give a read-only copy that the final DeleteFile could not remove.
                        Try
                            If IO.File.Exists(tempPath) Then
                                IO.File.SetAttributes(tempPath, IO.FileAttributes.Normal)
                            End If
                        Catch ex As Exception
                            DebugLog(Now & " Debug log (ProcessRanorex) SetAttributes error: " & ex.Message)
                        End Try
                        Dim bTempPathUsed As Boolean
                        ' When no copy exists, the original file is read instead, and
                        ' bTempPathUsed stays False so the cleanup below never deletes the source
                        ' log.
                        If Not IO.File.Exists(tempPath) Then
                            tempPath = sLogFile
                            bTempPathUsed = False
                        Else
                            bTempPathUsed = True
                        End If
                        DebugLog(Now & " Debug log (ProcessRanorex) tempPath=" & tempPath)

                        ' The code below reads only the "Detailed" table; both passes are skipped
                        ' when the result is Nothing, has no tables, or has no table by that name.
                        Dim lmstatData As Data.DataSet = objRanorexRptLog.ReadData(tempPath, True, 0, "")
                        sPort = "0"

                        'Figure out PortAtServer and dtDetailedLogTable
                        If Not lmstatData Is Nothing AndAlso lmstatData.Tables.Count > 0 AndAlso Not lmstatData.Tables("Detailed") Is Nothing Then
                            DebugLog(Now & " Debug log (ProcessRanorex) Row Count2=" & lmstatData.Tables("Detailed").Rows.Count)
                            Dim dr1 As DataRow
                            For Each objRow As DataRow In lmstatData.Tables("Detailed").Rows
                                ' A row with both times goes to dtDetailedLogTable, a row with
                                ' only an in time goes to dtDetailedLogTableAll, a row with only
                                ' an out time is taken by the second pass, and a row with neither
                                ' is dropped.
                                If Not IsDBNull(objRow("DateAndTimeIn")) And Not IsDBNull(objRow("DateAndTimeOut")) Then
                                    dr1 = dtDetailedLogTable.NewRow()
                                    dr1("PortAtServer") = sPort & "@" & sServer
                                    dr1("Port") = sPort
                                    dr1("Server") = sServer
                                    dr1("Feature") = objRow("Feature").ToString
                                    ' Formatting and parsing again cuts the time to the minute, so
                                    ' 14:37:52 becomes 14:37 and seconds never reach the database;
                                    ' CDate parses the text with the current culture.
                                    dr1("SnapShotDate") = CDate(Format(objRow("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                    dr1("UserName") = objRow("UserName").ToString
                                    dr1("UserHost") = objRow("HostName").ToString
                                    dr1("Display") = ""
                                    dr1("CheckedOutDate") = CDate(Format(objRow("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                    ' SessionId must be numeric text and LeasedCount must not be
                                    ' DBNull, or the parse throws. The outer Catch then skips the
                                    ' remaining rows and the temp cleanup, but rows already added
                                    ' stay and are still written below.
                                    dr1("LicHandle") = Integer.Parse(objRow("SessionId").ToString)
                                    dr1("Licenses") = CInt(objRow("LeasedCount"))
                                    dr1("LicenseSystem") = "Ranorex"
                                    dtDetailedLogTable.Rows.Add(dr1)
                                ElseIf Not IsDBNull(objRow("DateAndTimeIn")) And IsDBNull(objRow("DateAndTimeOut")) Then
                                    dr1 = dtDetailedLogTableAll.NewRow()
                                    dr1("PortAtServer") = sPort & "@" & sServer
                                    dr1("Port") = sPort
                                    dr1("Server") = sServer
                                    dr1("Feature") = objRow("Feature").ToString
                                    dr1("SnapShotDate") = CDate(Format(objRow("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                    dr1("UserName") = objRow("UserName").ToString
                                    dr1("UserHost") = objRow("HostName").ToString
                                    dr1("Display") = ""
                                    dr1("LicHandle") = Integer.Parse(objRow("SessionId").ToString)
                                    dr1("Licenses") = CInt(objRow("LeasedCount"))
                                    dr1("LicenseSystem") = "Ranorex"
                                    dtDetailedLogTableAll.Rows.Add(dr1)
                                End If
                            Next

                        End If


                        'Return
                        If Not lmstatData Is Nothing AndAlso lmstatData.Tables.Count > 0 AndAlso Not lmstatData.Tables("Detailed") Is Nothing Then
                            DebugLog(Now & " Debug log (ProcessRanorex) Row Count2=" & lmstatData.Tables("Detailed").Rows.Count)
                            Dim dr1 As DataRow
                            For Each objRow As DataRow In lmstatData.Tables("Detailed").Rows
                                ' Second pass over the same rows: only rows with an out time and
                                ' no in time match, and they are left without a SnapShotDate.
                                If IsDBNull(objRow("DateAndTimeIn")) And Not IsDBNull(objRow("DateAndTimeOut")) Then
                                    dr1 = dtDetailedLogTableReturn.NewRow()
                                    dr1("PortAtServer") = sPort & "@" & sServer
                                    dr1("Port") = sPort
                                    dr1("Server") = sServer
                                    dr1("Feature") = objRow("Feature").ToString
                                    dr1("UserName") = objRow("UserName").ToString
                                    dr1("UserHost") = objRow("HostName").ToString
                                    dr1("Display") = ""
                                    dr1("CheckedOutDate") = CDate(Format(objRow("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                    dr1("LicHandle") = Integer.Parse(objRow("SessionId").ToString)
                                    dr1("Licenses") = CInt(objRow("LeasedCount"))
                                    dr1("LicenseSystem") = "Ranorex"
                                    dtDetailedLogTableReturn.Rows.Add(dr1)
                                End If
                            Next

                        End If

                        Try
                            ' Only the temp copy is deleted; a delete error is swallowed because
                            ' the data has already been read.
                            If bTempPathUsed Then
                                My.Computer.FileSystem.DeleteFile(tempPath)
                            End If
                        Catch ex As Exception
                        End Try

                    Else
                        ' A missing source file is only logged, and the method goes on with empty
                        ' tables, so the Append call still commits an empty transaction and
                        ' returns True.
                        ErrLog(Now & " Error in ProcessRanorex: file not found: " & sLogFile)
                    End If
            End Select

        Catch Exc As Exception
            ErrLog(Now & " Error in ProcessRanorex inner2: " & Exc.Message)
        End Try

        'Open/Create the DB that will hold the data

        'MDB
        If sMdbConnstr <> String.Empty Then
            cnn1 = MDB_OpenDB(sMdbConnstr)
            Dim cmd As New OleDb.OleDbCommand

            cmd.Connection = cnn1
        Else
            If sServerConnstr <> String.Empty Then
                sqlConn = SQLServer_OpenDB(sServerConnstr)
            ElseIf sSqlConnstr <> String.Empty Then
                sqlConn = SQLServer_OpenDB(sSqlConnstr)
            End If

            ' With neither server string set, sqlConn keeps its earlier value (Nothing on a first
            ' run), and none of the Append calls below runs.
            sqlcmd.Connection = sqlConn
        End If

        DebugLog(Now & " Ranorex AppendToMDB 2c")

        DebugLog(Now & " Ranorex PutLogTablePrev ready")

        'Append the FeatureUsage table to the DB
        Try
            If sMdbConnstr <> String.Empty Then
                ' dtDetailedLogTable is passed as both detailed arguments, so only sessions with
                ' both in and out times are counted for lingering and inserted.
                Ranorex = AppendToMDB(cnn1, TimeStamp, sTmpServerOutput, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf sServerConnstr <> String.Empty Then
                Ranorex = AppendToSQLServer(sqlConn, TimeStamp, sTmpServerOutput, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf sSqlConnstr <> String.Empty Then
                Ranorex = AppendToSQLServer(sqlConn, TimeStamp, sTmpServerOutput, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            End If
        Catch ex As Exception
            ErrLog(Now & " Error in Ranorex AppendTo1: " & ex.ToString)
        End Try

        ' The close follows the same branch order as the open, and any exception inside the Append
        ' call was already caught above, so the close still runs.
        If sMdbConnstr <> String.Empty Then
            'Close the access db
            MDB_CloseDB(cnn1)
        ElseIf sServerConnstr <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        ElseIf sSqlConnstr <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        End If

        'Dispose dataTables
        dtFeatureUsage = Nothing
        dtDetailedLogTable = Nothing
        sTmpServerOutput = Nothing

        DebugLog(Now & " Ranorex ready")
    End Function

    ''' <summary>
    ''' Writes one summary row per FeatureUsage row, then the detailed rows in one transaction.
    ''' Errors are logged, not thrown; True once the detailed rows are committed.
    ''' </summary>
    Private Function AppendToMDB(ByVal cnn1 As OleDb.OleDbConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable) As Boolean
        Try
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            ' Sorting by PortAtServer, then Feature, writes the summary rows grouped by server.
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTableAll As New DataView(dtDetailedLogTableAll)
            Dim drFeatureUsage As DataRowView
            Dim drDetailedLogTableTmp As DataRowView
            Dim iLingerCnt As Integer
            Dim sPortAtServer As String
            Dim drDetailedLogTableAll As DataRowView

            'Add data to LOG table
            For Each drFeatureUsage In dvFeatureUsage
                ' A blank feature name produces no summary row.
                If drFeatureUsage("Feature").ToString <> "" Then
                    iLingerCnt = 0
                    ' Lingering licences are counted only for base feature names, those without "
                    ' @ ", that have a known licence total.
                    If InStr(drFeatureUsage("Feature").ToString, " @ ") = 0 And drFeatureUsage("AvailableLicences").ToString <> "" Then
                        ' Matches detail rows on the same PortAtServer whose Feature is this name
                        ' or begins with name plus " @ "; for example, "Studio" counts "Studio"
                        ' and "Studio @ x". Single quotes in the feature are doubled to stay
                        ' inside the filter literal, while PortAtServer is inserted as it is.
                        dvDetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drFeatureUsage("PortAtServer").ToString & "' AND (Feature LIKE '" & drFeatureUsage("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drFeatureUsage("Feature").ToString.Replace("'", "''") & " @ *')"

                        For Each drDetailedLogTableAll In dvDetailedLogTableAll
                            ' IsDate is False for DBNull, so only rows with a real LingerDate are
                            ' counted.
                            If IsDate(drDetailedLogTableAll("LingerDate")) Then iLingerCnt += 1
                        Next
                    End If

                    sPortAtServer = drFeatureUsage("PortAtServer").ToString
                    ' Keeps the text between the first '@' and the next comma, so "0@lic01,lic02"
                    ' gives "lic01"; a value without '@' throws IndexOutOfRangeException, and the
                    ' method then logs it and returns False.
                    sPortAtServer = sPortAtServer.Split("@"c)(1).Split(","c)(0)
                    ' Each summary row is logged under its own DateTime, which replaces the
                    ' timestamp passed in.
                    dTimeStamp = CDate(drFeatureUsage("DateTime"))

                    'Add a log entry to the MDB/SQL server
                    If drFeatureUsage("AvailableLicences").ToString <> "" Then
                        MDB_AddToLog(cnn1, sPortAtServer, dTimeStamp, drFeatureUsage("Feature").ToString, CInt(drFeatureUsage("AvailableLicences")), CInt(drFeatureUsage("UsedLicences")), iLingerCnt) '<--log the checkedout users
                    Else
                        ' Without an available-licence count, the row is logged with 0 available
                        ' and 0 lingering.
                        MDB_AddToLog(cnn1, sPortAtServer, dTimeStamp, drFeatureUsage("Feature").ToString, 0, CInt(drFeatureUsage("UsedLicences")), 0) '<--log the checkedout users
                    End If
                End If
            Next

            Dim trans As OleDb.OleDbTransaction
            ' Only the detailed inserts are inside this transaction. Any failure rolls back all of
            ' them, and the exception is logged below.
            trans = cnn1.BeginTransaction

            Try
                For Each drDetailedLogTableTmp In dvDetailedLogTableTmp
                    ' The 0 is written back into the caller's DataRow, so the table passed in is
                    ' changed.
                    If IsDBNull(drDetailedLogTableTmp("Licenses")) Or drDetailedLogTableTmp("Licenses").ToString = "" Then drDetailedLogTableTmp("Licenses") = 0
                    If drDetailedLogTableTmp("LicenseSystem").ToString = "Ranorex" Then
                        dTimeStamp = CDate(drDetailedLogTableTmp("SnapShotDate"))
                    End If
                    ' Rows with any Reserved text are skipped; rows built by Ranorex never set
                    ' Reserved or LingerDate, so each of them is inserted with the fixed
                    ' placeholder linger date.
                    If drDetailedLogTableTmp("Reserved").ToString = "" Then
                        If drDetailedLogTableTmp("LingerDate").ToString = "" Then
                            MDB_AddDetailedUserLog(cnn1, trans, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, CDate(drDetailedLogTableTmp("SnapShotDate")), #1/1/1970#, CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")))
                        Else
                            MDB_AddDetailedUserLog(cnn1, trans, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, CDate(drDetailedLogTableTmp("SnapShotDate")), CDate(drDetailedLogTableTmp("LingerDate")), CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")))
                        End If
                    End If
                Next ' drDetailedLogTableTmp
                trans.Commit()
                Return True
            Catch
                trans.Rollback()
                ' Rethrowing passes the error to the outer Catch, which logs it and lets the
                ' method return False.
                Throw
            End Try
        Catch ex As Exception
            ErrLog(Now & " Error in Ranorex AppendToMDB: " & ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same flow as AppendToMDB, but against SQL Server. Unlike AppendToMDB, rows with a blank
    ''' Feature still get a summary row, and detailed rows from other license systems use the
    ''' running timestamp instead of their own SnapShotDate.
    ''' </summary>
    Private Function AppendToSQLServer(ByVal sqlConn As SqlClient.SqlConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable) As Boolean
        Try
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTableAll As New DataView(dtDetailedLogTableAll)
            Dim drFeatureUsage As DataRowView
            Dim drDetailedLogTableTmp As DataRowView
            Dim iLingerCnt As Integer
            Dim sPortAtServer As String
            Dim drDetailedLogTableAll As DataRowView

            'Add data to LOG table
            For Each drFeatureUsage In dvFeatureUsage

                iLingerCnt = 0
                If InStr(drFeatureUsage("Feature").ToString, " @ ") = 0 And drFeatureUsage("AvailableLicences").ToString <> "" Then
                    dvDetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drFeatureUsage("PortAtServer").ToString & "' AND (Feature LIKE '" & drFeatureUsage("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drFeatureUsage("Feature").ToString.Replace("'", "''") & " @ *')"

                    For Each drDetailedLogTableAll In dvDetailedLogTableAll
                        If IsDate(drDetailedLogTableAll("LingerDate")) Then iLingerCnt += 1
                    Next
                End If

                sPortAtServer = drFeatureUsage("PortAtServer").ToString
                sPortAtServer = sPortAtServer.Split("@"c)(1).Split(","c)(0)
                dTimeStamp = CDate(drFeatureUsage("DateTime"))

                'Add a log entry to the MDB/SQL server
                If drFeatureUsage("AvailableLicences").ToString <> "" Then
                    SQLServer_AddToLog(sqlConn, sPortAtServer, dTimeStamp, drFeatureUsage("Feature").ToString, CInt(drFeatureUsage("AvailableLicences")), CInt(drFeatureUsage("UsedLicences")), iLingerCnt) '<--log the checkedout users
                Else
                    SQLServer_AddToLog(sqlConn, sPortAtServer, dTimeStamp, drFeatureUsage("Feature").ToString, 0, CInt(drFeatureUsage("UsedLicences")), 0) '<--log the checkedout users
                End If
            Next

            Dim sqlCmd As New SqlClient.SqlCommand()
            Dim SQLtrans As SqlClient.SqlTransaction

            'Create the SQL transaction
            SQLtrans = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            ' Statements executed through sqlCmd belong to this transaction, and the same command
            ' object is handed to every insert call below.
            sqlCmd.Transaction = SQLtrans
            sqlCmd.Connection = sqlConn
            Dim bUDetails As Boolean
            Dim bHDetails As Boolean
            Dim bAppName As Boolean
            Dim bServerNames As Boolean
            Try
                'Tables are checked only once per Ranorex log
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                ' ExecuteScalar returns Nothing only when the query yields no row, so each flag is
                ' True exactly when its table is empty; the four flags go unchanged to every
                ' insert call.
                bUDetails = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                bHDetails = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
                bAppName = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                bServerNames = sqlCmd.ExecuteScalar Is Nothing

                For Each drDetailedLogTableTmp In dvDetailedLogTableTmp
                    If IsDBNull(drDetailedLogTableTmp("Licenses")) Or drDetailedLogTableTmp("Licenses").ToString = "" Then drDetailedLogTableTmp("Licenses") = 0
                    If drDetailedLogTableTmp("LicenseSystem").ToString = "Ranorex" Then
                        ' dTimeStamp carries over between iterations: a non-Ranorex row takes the
                        ' last Ranorex SnapShotDate seen, or else the DateTime of the last summary
                        ' row, or else the value passed in.
                        dTimeStamp = CDate(drDetailedLogTableTmp("SnapShotDate"))
                    End If
                    If drDetailedLogTableTmp("Reserved").ToString = "" Then
                        If drDetailedLogTableTmp("LingerDate").ToString = "" Then
                            If drDetailedLogTableTmp("LicenseSystem").ToString = "Ranorex" Then
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, CDate(drDetailedLogTableTmp("SnapShotDate")), #1/1/1970#, CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")), bUDetails, bHDetails, bAppName, bServerNames)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, dTimeStamp, #1/1/1970#, CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")), bUDetails, bHDetails, bAppName, bServerNames)
                            End If
                        Else
                            If drDetailedLogTableTmp("LicenseSystem").ToString = "Ranorex" Then
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, CDate(drDetailedLogTableTmp("SnapShotDate")), CDate(drDetailedLogTableTmp("LingerDate")), CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")), bUDetails, bHDetails, bAppName, bServerNames)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drDetailedLogTableTmp("Server").ToString, drDetailedLogTableTmp("Feature").ToString, drDetailedLogTableTmp("UserName").ToString, drDetailedLogTableTmp("UserHost").ToString, dTimeStamp, CDate(drDetailedLogTableTmp("LingerDate")), CDate(drDetailedLogTableTmp("CheckedOutDate")), drDetailedLogTableTmp("LicHandle").ToString, CInt(drDetailedLogTableTmp("Licenses")), bUDetails, bHDetails, bAppName, bServerNames)
                            End If
                        End If
                    End If
                Next ' drDetailedLogTableTmp
                SQLtrans.Commit()
                Return True
            Catch
                ' The rollback undoes the detailed inserts only; the rethrow leads to the logged
                ' False result.
                SQLtrans.Rollback()
                Throw
            End Try
        Catch ex As Exception
            ErrLog(Now & " Error in Ranorex AppendToSQLServer: " & ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Moves the ANSI code of each character by 128 in either direction, so applying it twice gives
    ''' back the text; for example, 'A' (65) becomes 193 and then 65 again. Asc and Chr use the
    ''' system ANSI code page, and Mid assignment replaces characters in the local copy.
    ''' </summary>
    Private Function SimpleCrypt(ByVal Text As String) As String
        Dim i As Integer
        Dim res As String = ""
        For i = 1 To Len(Text)
            If Asc(Mid(Text, i, 1)) < 128 Then
                res = CStr(Asc(Mid(Text, i, 1)) + 128)
            ElseIf Asc(Mid(Text, i, 1)) > 128 Then
                res = CStr(Asc(Mid(Text, i, 1)) - 128)
            End If
            Mid(Text, i, 1) = Chr(CInt(res))
        Next i
        SimpleCrypt = Text
    End Function

    ''' <summary>
    ''' Resolves the host through DNS and returns the first address in the InterNetwork family, or
    ''' "" when there is none or when resolution raises a SocketException; other exception types,
    ''' such as ArgumentNullException for Nothing, reach the caller.
    ''' </summary>
    Public Function GetIPv4(ByVal host As String) As String
        Try
            ' Get the IP addresses from the host
            Dim ips() As Net.IPAddress = Net.Dns.GetHostEntry(host).AddressList

            ' Get the IPv4 address
            For Each ip As Net.IPAddress In ips
                ' The enum name is compared as text, so "InterNetwork" matches IPv4 only and not
                ' "InterNetworkV6".
                If ip.AddressFamily.ToString() = "InterNetwork" Then
                    Return (ip.ToString())
                End If
            Next
        Catch sEx As Net.Sockets.SocketException
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as GetIPv4, filtered to the InterNetworkV6 family, but any exception here, not
    ''' only a SocketException, yields "".
    ''' </summary>
    Public Function GetIPv6(ByVal host As String) As String
        Try
            ' Get the IP addresses from the host
            Dim ips() As Net.IPAddress = Net.Dns.GetHostEntry(host).AddressList
            ' Get the IPv6 address
            For Each ip As Net.IPAddress In ips
                If ip.AddressFamily.ToString() = "InterNetworkV6" Then
                    Return (ip.ToString())
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' For each detailed row with a LingerDate, pings its UserHost and writes OK or ERR with the
    ''' current time through whichever connection field is set; it writes only while cnn1 or sqlConn
    ''' holds a connection.
    ''' </summary>
    Private Sub PingHosts(ByVal dtDetailedLogTable As DataTable)
        Try
            Dim dvDetailedLogTable As DataView
            dvDetailedLogTable = New DataView(dtDetailedLogTable)
            dvDetailedLogTable.RowFilter = "LingerDate Is Not Null"

            Dim drlg As DataRowView
            DebugLog(Now & " Number of rows with borrowed licenses: " & CStr(dvDetailedLogTable.Count))
            ' The log line above gives the filtered count, so it shows how many hosts will be
            ' pinged.
            For Each drlg In dvDetailedLogTable
                Dim PingResult As Boolean = False
                Dim myhost As String
                myhost = drlg("UserHost").ToString

                Dim sendPingCnt As Integer
                ' The loop makes exactly one attempt; raising the upper bound adds retries, and
                ' Exit For stops at the first success.
                For sendPingCnt = 1 To 1
                    Try
                        ' Ping can throw instead of returning False for a host it cannot resolve;
                        ' the empty Catch turns that into ERR.
                        PingResult = My.Computer.Network.Ping(myhost)
                    Catch
                    End Try
                    If PingResult = True Then Exit For
                Next
                Dim sStatus As String
                If PingResult = True Then
                    sStatus = "OK"
                Else
                    sStatus = "ERR"
                End If
                ' cnn1 wins when both fields hold objects, so results then go to the Access table.
                If Not IsNothing(cnn1) Then
                    'Write pinged host data to the database
                    MDB_AddTo_tblPingedHosts(cnn1, drlg("Server").ToString, drlg("Feature").ToString, drlg("UserName").ToString, drlg("UserHost").ToString, CDate(drlg("CheckedOutDate")), CDate(drlg("LingerDate")), CInt(drlg("LicHandle")), Now, sStatus)
                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, drlg("Server").ToString, drlg("Feature").ToString, drlg("UserName").ToString, drlg("UserHost").ToString, CDate(drlg("CheckedOutDate")), CDate(drlg("LingerDate")), CInt(drlg("LicHandle")), Now, sStatus)
                End If
            Next

            dtDetailedLogTable = Nothing
        Catch ex As Exception
            ErrLog(Now & " Error in Ranorex PingHosts: " & ex.ToString)
        End Try
        DebugLog(Now & " Ranorex PingHosts output ready")
    End Sub

End Class
