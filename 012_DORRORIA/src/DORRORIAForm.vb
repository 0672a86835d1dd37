' Reads licence-usage logs and stores their sessions and denials in an Access (.mdb) database
' through OLE DB or in SQL Server. The Load handler reads settings from the registry and the
' command line, then calls DORRORIA once in IMPORT mode (one file named on the command line) or
' SERVICE mode (each log listed in the registry). DORRORIA picks the database from the
' configuration file's default connection string and opens it into the cnn1 or sqlConn field. It
' reads each log through DORRORIA_LogReader and sorts the rows: closed sessions, check-ins whose
' checkout came earlier, and checkouts still open. Check-ins are paired with open checkouts saved
' by an earlier run, and checkouts still open are saved for the next run. AppendToMDB or
' AppendToSQLServer then writes the rows, and SERVICE read positions go back to the registry only
' after that write commits.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml
Imports System.Text.RegularExpressions


''' <summary>
''' Holds the argument and connection state shared by DORRORIA and PingHosts. The Load handler fills
''' it from the command line before any log is read.
''' </summary>
Public Class DORRORIAForm
    ''' <summary>
    ''' Log path from the third command-line argument, or "" when that argument is absent. IMPORT
    ''' mode reads this single file.
    ''' </summary>
    Private sLogFileName As String
    ''' <summary>
    ''' Port used to build "port@server" keys. It starts as the fourth command-line argument, or
    ''' "31010" when that is absent. In SERVICE mode each registry entry overwrites it with the text
    ''' before "@" in its first field.
    ''' </summary>
    Private sPort As String
    ''' <summary>
    ''' OLE DB connection, set only when the default connection string names the .mdb entry. The
    ''' denial loop and PingHosts test it for Nothing to choose Access over SQL Server.
    ''' </summary>
    Private cnn1 As OleDbConnection
    ''' <summary>
    ''' SQL Server connection, opened for either of the two server connection-string entries. It is
    ''' used wherever cnn1 is Nothing.
    ''' </summary>
    Private sqlConn As SqlConnection


    ''' <summary>
    ''' The whole job runs inside Load, and End then terminates the process, so the form is never
    ''' shown. Any exception escaping the settings or the DORRORIA run is logged here as "Error
    ''' ProcessDORRORIA".
    ''' </summary>
    Private Sub DORRORIAForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any exception that escapes the settings or the DORRORIA call lands in the outer Catch
        ' below. The End after it then stops the process either way.
        Try
            Try
                ' Debug logging is on only when the stored value converts to -1, which is VB's
                ' integer form of True. A read or conversion failure is swallowed, so bDebugLog
                ' keeps its previous value.
                bDebugLog = CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1
            Catch ex As Exception
            End Try
            DebugLog(Now & " Debug log (ProcessDORRORIA exe) Load start")

            MyGetTempPath()


            Try
                ' Every running process with this name is moved to BelowNormal priority. Failures,
                ' such as lacking rights over another user's process, are ignored so the import
                ' still runs.
                Dim procs() = Process.GetProcessesByName("OBVATIA")
                For Each proc In procs
                    proc.PriorityClass = ProcessPriorityClass.BelowNormal
                Next
            Catch ex As Exception

            End Try


            ' Element 0 is the program's own path, so the mode is at index 1, the log file at
            ' index 2 and the port at index 3. For example, "prog.exe IMPORT C:\logs\a.log 27000"
            ' gives length 4.
            Dim argsDORRORIA() As String = System.Environment.GetCommandLineArgs()


            ' The count and each argument are logged so a failed start can be traced to its
            ' command line.
            DebugLog(Now & " Debug log (ProcessDORRORIA exe) arguments.Length: " & argsDORRORIA.Length.ToString)

            For Each s As String In argsDORRORIA
                DebugLog(Now & " Debug log (ProcessDORRORIA exe) arguments: " & s)

            Next


            ' With only the program path (length 1) no settings are read and no log is processed;
            ' the handler logs "Load end" and the process ends.
            If argsDORRORIA.Length > 1 Then
                ' 10 is set first so that a conversion failure just below still leaves a usable
                ' interval.
                iInterval = 10

                Try
                    ' A missing value returns the default 10. Text that CInt cannot convert
                    ' throws; the Catch logs the raw value, read a second time for the message,
                    ' and the 10 set above remains.
                    iInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "Interval", 10))
                Catch ex As Exception
                    ErrLog(CStr(Now) & " DORRORIA Error Interval (" & My.Computer.Registry.GetValue(sRegLoc, "Interval", 10).ToString + "): " & ex.Message)
                End Try

                ' Convert.ToString turns a missing registry value into "", so each email setting
                ' is a string and never Nothing.
                EmailFrom = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailFrom", ""))
                EmailTo = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailTo", ""))
                EmailSubject = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailSubject", ""))
                EmailSubjectUrgent = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailSubjectUrgent", ""))
                EmailSMTP = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTP", ""))
                EmailSMTPUserName = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPUserName", ""))
                ' The stored password goes through SimpleCrypt, which shifts each character code
                ' by 128, before it is kept for SMTP use.
                EmailSMTPPW = SimpleCrypt(Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPPW", "")))
                ' An empty user name or password is replaced by the literal text "empty", so later
                ' code always receives a non-empty value.
                If EmailSMTPUserName = "" Then
                    EmailSMTPUserName = "empty"
                End If
                If EmailSMTPPW = "" Then
                    EmailSMTPPW = "empty"
                End If

                Try
                    ' A numeric flag. When conversion fails, the raw value is logged and the
                    ' setting falls back to 0.
                    EmailSMTPCredentials = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0))
                Catch ex As Exception
                    ErrLog(CStr(Now) & " Error EmailSMTPCredentials (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0).ToString + "): " & ex.Message)
                    EmailSMTPCredentials = 0
                End Try

                Try
                    ' Unlike its neighbours, a bad EmailSSL value is not logged; it silently
                    ' becomes 0.
                    EmailSSL = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSSL", 0))
                Catch ex As Exception
                    EmailSSL = 0
                End Try

                Try
                    ' A bad Ping value is logged with its raw text and becomes 0.
                    iPing = CInt(My.Computer.Registry.GetValue(sRegLoc, "Ping", 0))
                Catch ex As Exception
                    ErrLog(CStr(Now) & " Error Ping (" & My.Computer.Registry.GetValue(sRegLoc, "Ping", 0).ToString + "): " & ex.Message)
                    iPing = 0
                End Try

                Try
                    ' A bad port value is logged and becomes 0.
                    EmailSMTPport = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0))
                Catch ex As Exception
                    ErrLog(CStr(Now) & " Error EmailSMTPport (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0).ToString + "): " & ex.Message)
                    EmailSMTPport = 0
                End Try

                Try
                    ' A missing key yields the default 0, which converts without error. If the key
                    ' holds "", CInt("") throws and the raw text is "", so the value is taken as
                    ' unset and not logged. Any other bad text, such as "abc", is logged. Both
                    ' cases give 0.
                    EmailInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString <> "" Then
                        ErrLog(CStr(Now) & " Error EmailInterval (" & My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString + "): " & ex.Message)
                    End If
                    EmailInterval = 0
                End Try

                Try
                    ' Same rule as EmailInterval: an empty string becomes 0 silently, and other
                    ' bad text is logged first.
                    EmailIntervalEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString <> "" Then
                        ErrLog(CStr(Now) & " Error EmailIntervalEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString + "): " & ex.Message)
                    End If
                    EmailIntervalEnabled = 0
                End Try

                Try
                    ' Same empty-versus-bad rule, for the urgent interval.
                    EmailIntervalUrgent = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString <> "" Then
                        ErrLog(CStr(Now) & " Error EmailIntervalUrgent (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString + "): " & ex.Message)
                    End If
                    EmailIntervalUrgent = 0
                End Try

                Try
                    ' Same empty-versus-bad rule, for the urgent-interval flag.
                    EmailIntervalUrgentEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString <> "" Then
                        ErrLog(CStr(Now) & " Error EmailIntervalUrgentEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString + "): " & ex.Message)
                    End If
                    EmailIntervalUrgentEnabled = 0
                End Try

                ' Both lists accept commas or semicolons as separators; for example
                ' "hostA,hostB;hostC" is stored as "hostA;hostB;hostC".
                sPingHosts = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "PingHosts", "")).Replace(",", ";")
                sHostIPtimes = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "HostIPtimes", "")).Replace(",", ";")
                Try
                    ' When conversion fails, an empty value is taken as 0 silently, and any other
                    ' text is logged without its value.
                    iHostIPday = CInt(My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0).ToString <> "" Then
                        ErrLog(CStr(Now) & " Error HostIPday: " & ex.Message)
                    End If
                    iHostIPday = 0
                End Try
                ' Commas are normalised to semicolons here too.
                sHostIPtime = Convert.ToString(My.Computer.Registry.GetValue(sRegLoc, "HostIPtime", "")).Replace(",", ";")

                ' Index 2 is read only when at least three arguments exist, so a missing file name
                ' gives "" rather than an index error.
                If argsDORRORIA.Length > 2 Then
                    sLogFileName = argsDORRORIA(2)
                Else
                    sLogFileName = ""
                End If
                DebugLog(Now & " Debug log (ProcessDORRORIA exe) sLogFileName: " & sLogFileName)
                ' When no port argument is given, "31010" is used. In SERVICE mode this is
                ' overwritten for each registry entry.
                If argsDORRORIA.Length > 3 Then
                    sPort = argsDORRORIA(3)
                Else
                    sPort = "31010"
                End If
                DebugLog(Now & " Debug log (ProcessDORRORIA exe) sPort: " & sPort)

                ' Index 1 is safe here because this block runs only when the length is above 1.
                DebugLog(Now & " Debug log (ProcessDORRORIA exe) arguments(1): " & argsDORRORIA(1))
                ' IMPORT and SERVICE start processing here. Any other mode ends the process at
                ' once.
                If argsDORRORIA(1).ToUpper = "IMPORT" Then
                    ' The mode is compared after ToUpper, so "import" or "Service" take the same
                    ' paths.
                    DORRORIA("IMPORT")
                ElseIf argsDORRORIA(1).ToUpper = "SERVICE" Then
                    DORRORIA("SERVICE")
                Else
                    End
                End If

            End If
            DebugLog(Now & " Debug log (ProcessDORRORIA exe) Load end")
        Catch ex As Exception
            ErrLog(CStr(Now) & " Error ProcessDORRORIA: " & ex.Message)
            ' After any failure iPing is reset to 0. The End that follows the Try stops the
            ' process whatever the outcome.
            iPing = 0
        End Try
        End
    End Sub

    ''' <summary>
    ''' Runs one full pass for arg "IMPORT" or "SERVICE". It opens the configured database, then
    ''' reads each log twice: once from its saved position for closed sessions, pending check-ins
    ''' and denials, and once more for checkouts still open. Next it pairs pending check-ins with
    ''' stored open checkouts, saves or clears the open-checkout table, and writes everything
    ''' through one Append call. Each stage has its own Try, so a failure is logged and later stages
    ''' still run. The connection is closed at the end.
    ''' </summary>
    Sub DORRORIA(ByVal arg As String)
        ' dtLog is handed to the reader's fillDataTable and Flexdebug, and is replaced by the
        ' table fillDataTable returns.
        Dim dtLog As New DataTable
        Dim lcrlog As New DORRORIA_LogReader
        With dtLog
            .Columns.Add("CompleteLog")
            .Columns.Add("FullPath")
            .Columns.Add("TimeZone")
            .Columns.Add("LastRowId")
            .Columns.Add("LastRowString")
            .Columns.Add("FileSize")
            .Columns.Add("FirstRowString")
        End With
        ' Per-feature licence counts. The Append functions sort this table by PortAtServer and
        ' Feature and add one log record per row.
        Dim dtFeatureUsage As New DataTable("FeatureUsage")
        With dtFeatureUsage
            .Columns.Add("PortAtServer")
            .Columns.Add("Feature")
            .Columns.Add("DateTime", Type.GetType("System.DateTime"))
            .Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
            .Columns.Add("UsedLicences", Type.GetType("System.Int32"))
            .Columns.Add("FeatureStatus")
        End With
        Dim dtFeatureUsage_Clone As New DataTable("FeatureUsage")
        dtFeatureUsage_Clone = dtFeatureUsage.Clone
        ' Closed sessions written by the Append call. SnapShotDate holds the check-in time and
        ' CheckedOutDate the checkout time, both cut to the minute.
        Dim dtDetailedLogTable As New DataTable("DetailedLogTable")
        With dtDetailedLogTable
            .Columns.Add("PortAtServer")
            .Columns.Add("Server")
            .Columns.Add("Port")
            .Columns.Add("UserName")
            .Columns.Add("UserHost")
            .Columns.Add("Display")
            .Columns.Add("Feature")
            .Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
            .Columns.Add("LingerDate", Type.GetType("System.DateTime"))
            .Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
            .Columns.Add("LicHandle", Type.GetType("System.Int32"))
            .Columns.Add("Reserved")
            .Columns.Add("LicenseType")
            .Columns.Add("Licenses")
            .Columns.Add("LicenseSystem")
        End With
        ' Checkouts with no check-in, saved for the next run. It has the same columns as the
        ' closed-session table plus CheckedOutDateOrg.
        Dim dtDetailedLogTablePrev As New DataTable("DetailedLogTable")
        With dtDetailedLogTablePrev
            .Columns.Add("PortAtServer")
            .Columns.Add("Server")
            .Columns.Add("Port")
            .Columns.Add("UserName")
            .Columns.Add("UserHost")
            .Columns.Add("Display")
            .Columns.Add("Feature")
            .Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
            .Columns.Add("LingerDate", Type.GetType("System.DateTime"))
            .Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
            .Columns.Add("LicHandle", Type.GetType("System.Int32"))
            .Columns.Add("Reserved")
            .Columns.Add("LicenseType")
            .Columns.Add("Licenses")
            .Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
            .Columns.Add("LicenseSystem")
        End With
        ' Check-ins whose checkout is not in this read. They are matched against stored open
        ' checkouts after all logs are read.
        Dim dtDetailedLogTableAppend As New DataTable("DetailedLogTable")
        dtDetailedLogTableAppend = dtDetailedLogTablePrev.Clone
        ' Replaced by the open-checkout rows loaded from the database before pairing.
        Dim dtDetailedLogTableTmp As New DataTable("DetailedLogTable")
        dtDetailedLogTableTmp = dtDetailedLogTablePrev.Clone

        Dim lmstatError() As String = Nothing
        Dim DORRORIAFullPath As String
        Dim bLSTCignore As Boolean
        Dim DORRORIALastRowId As Long
        Dim LSTClicenses() As String
        ' Passed to fillDataTable and then compared with the re-read marker, so the reader can
        ' hand back a new value in it.
        Dim DORRORIALastRowString As String = ""
        Dim DORRORIAFirstRowString_tmp As String = ""

        Dim dtRPTRASdenylog As New DataTable
        With dtRPTRASdenylog
            .Columns.Add("Feature")
            .Columns.Add("UserName")
            .Columns.Add("HostName")
            .Columns.Add("Data_In", Type.GetType("System.DateTime"))
        End With

        Dim dtRPTRASdenylogPrev As New DataTable
        With dtRPTRASdenylogPrev
            .Columns.Add("Feature")
            .Columns.Add("UserName")
            .Columns.Add("HostName")
            .Columns.Add("Data_Out", Type.GetType("System.DateTime"))
            .Columns.Add("Data_In", Type.GetType("System.DateTime"))

        End With


        Dim dtRowtmp As DataRow
        Dim ds As DataSet

        Dim spath As String
        Dim xdoc As New XmlDocument
        Dim cnf As New clsConfigurationSettings
        Dim sqlTrans As SqlTransaction
        Dim connectStringServer As String
        Dim connectStringServerWithoutPasword As String
        cnf.loadConfigDoc(xdoc)
        Dim node As XmlNode = xdoc.SelectSingleNode("configuration/connectionStrings")
        Dim sConnStr As String
        Dim database As String = ""
        ' Returns the name of the default entry. Only three names are recognised; for any other
        ' name no connection string is read, and because a Nothing string equals String.Empty in
        ' VB, every later branch on spath or the server strings is skipped.
        sConnStr = cnf.ReadDefaultConnectionString

        If sConnStr = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            For Each connNode As XmlNode In node
                'loop through the connection string nodes
                If connNode.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                    spath = connNode.Attributes("connectionString").Value
                    spath = spath.Substring((spath.IndexOf(";Data Source=")) + 13).Trim(Chr(34))
                    database = spath
                    Exit For
                End If

            Next
        ElseIf sConnStr = "ConnectionStringServer" Then
            For Each connNode As XmlNode In node
                'loop through the connection string nodes
                If connNode.Attributes("name").Value = "ConnectionStringServer" Then
                    connectStringServer = connNode.Attributes("connectionString").Value
                    ' This copy, without the MARS flag and the password, is used only for the debug
                    ' lines below.
                    database = Regex.Replace(connectStringServer.Replace("MultipleActiveResultSets=True;", ""), "(Password|Pwd)\s*=[^;]*;?", "", RegexOptions.IgnoreCase)

                    ' MultipleActiveResultSets lets several commands be active on one connection
                    ' at once. A string that already names the key, with any value, is left as it
                    ' is; otherwise "Server=s;Database=d;" becomes
                    ' "Server=s;Database=d;MultipleActiveResultSets=True;".
                    If Not connectStringServer.Contains("MultipleActiveResultSets") Then
                        connectStringServer += "MultipleActiveResultSets=True;"
                    End If

                    ' A trial open fails early. The ApplicationException leaves DORRORIA and is logged
                    ' by the Load handler, so no log is read.
                    Try
                        Using conn As New SqlConnection(connectStringServer)
                            conn.Open()
                        End Using

                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If

            Next
        ElseIf sConnStr = "Connectionstring" Then
            ' Same steps as the ConnectionStringServer branch, but the result is kept in
            ' connectStringServerWithoutPasword, which later branches test third.
            For Each connNode As XmlNode In node
                'loop through the connection string nodes
                If connNode.Attributes("name").Value = "Connectionstring" Then
                    connectStringServerWithoutPasword = connNode.Attributes("connectionString").Value
                    ' The regular expression ignores case and removes a Password or Pwd pair with
                    ' its optional semicolon. For example, "Server=s;User Id=u;Pwd = x;" is logged
                    ' as "Server=s;User Id=u;".
                    database = Regex.Replace(connectStringServerWithoutPasword.Replace("MultipleActiveResultSets=True;", ""), "(Password|Pwd)\s*=[^;]*;?", "", RegexOptions.IgnoreCase)
                    If Not connectStringServerWithoutPasword.Contains("MultipleActiveResultSets") Then
                        connectStringServerWithoutPasword += "MultipleActiveResultSets=True;"
                    End If
                    Try
                        Using conn As New SqlConnection(connectStringServerWithoutPasword)
                            conn.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If

            Next
        End If

        DebugLog(Now & " Debug log (ProcessDORRORIA exe) database: " & database)

        Dim currentCommand As New SqlCommand
        ' Time at start of polling
        Dim dTimeStamp As Date = Now

        ' A failed open is logged and processing continues; cnn1 or sqlConn keeps its earlier
        ' value, and later stages log their own errors.
        Try

            ' Establish database connection
            If spath <> String.Empty Then
                DebugLog(Now & " DORRORIA database connection mdb: " & spath)

                ' The .mdb path is used only when the first connection-string entry was chosen;
                ' spath is otherwise Nothing.
                cnn1 = MDB_OpenDB(spath)

                Dim cmd As New OleDbCommand

                cmd.Connection = cnn1
            Else

                If connectStringServer <> String.Empty Then

                    DebugLog(Now & " DORRORIA database connection strSQLServer: " & database)

                    ' The MARS-extended string is used here, the same one that passed the trial
                    ' open above.
                    sqlConn = SQLServer_OpenDB(connectStringServer)
                ElseIf connectStringServerWithoutPasword <> String.Empty Then
                    DebugLog(Now & " DORRORIA database connection strSqlServerWithoutPswd: " & database)
                    sqlConn = SQLServer_OpenDB(connectStringServerWithoutPasword)
                End If

                currentCommand.Connection = sqlConn
            End If

        Catch ex As Exception
            DebugLog(Now & " Error in ProcessDORRORIA database connect: " & ex.Message)
            ErrLog(Now & " Error in ProcessDORRORIA database connect: " & ex.Message)
        End Try
        DebugLog(Now & " DORRORIA arg: " & arg)

        Dim i As Integer

        Try
            ' Starting at 1 makes IMPORT run exactly one pass of the loop below. SERVICE replaces
            ' it with the number of registry entries.
            Dim iEntryCount As Integer = 1

            If arg = "SERVICE" Then
                ' Each string in this registry array describes one licence log. It holds seven
                ' tab-separated fields: port@server, server, port, log path, ignore flag ("TRUE"
                ' to skip), last row id and last row string. Example: "31010@host1", "host1",
                ' "31010", "C:\logs\dorroria.log", "FALSE", "1250", then the text of row 1250.
                LSTClicenses = CType(My.Computer.Registry.GetValue(sRegLoc, "LSTClicenses", Nothing), String())

                ' When the value is missing, LSTClicenses stays Nothing and the SERVICE condition
                ' below skips the whole loop.
                If Not LSTClicenses Is Nothing Then
                    iEntryCount = LSTClicenses.Length
                    DebugLog(Now & " DORRORIA sl: " & iEntryCount.ToString)
                End If

            End If

            ' SERVICE needs a registry array with at least one string. An empty array gives a
            ' count of 0 and no pass.
            If arg = "IMPORT" OrElse (arg = "SERVICE" And Not LSTClicenses Is Nothing And iEntryCount > 0) Then
                ' Each entry runs inside its own Try, so one bad entry is logged with its index
                ' and the next entry is still processed.
                For i = 0 To iEntryCount - 1
                    Try
                        Dim aSplit() As String
                        Dim sDORRORIAPortServerS As String
                        Dim sDORRORIAServer As String
                        Dim sLSTCport As String
                        ' No log read yet for this entry.
                        ds = Nothing

                        If arg = "SERVICE" Then
                            aSplit = LSTClicenses(i).Split(vbTab)
                            If aSplit.Length <> 7 Then
                                ErrLog(Now & " Error in ProcessDORRORIA: Problem with registry key LSTClicenses, i=" & i & ", aSplit.Lenght=" & aSplit.Length)
                            End If

                            sDORRORIAPortServerS = aSplit(0)
                            ' The port comes from the text before "@" in the first field, so
                            ' "31010@host1" gives "31010". This replaces the command-line port for
                            ' this entry and for every key built from it.
                            sPort = sDORRORIAPortServerS.Split("@")(0)
                            sDORRORIAServer = aSplit(1)
                            sLSTCport = aSplit(2)
                            DORRORIAFullPath = aSplit(3)
                            ' The ignore flag is compared after ToUpper, so "true" and "True" also
                            ' skip the entry.
                            If aSplit(4).ToUpper = "TRUE" Then
                                bLSTCignore = True
                            Else
                                bLSTCignore = False
                            End If
                            ' A row id that is not numeric becomes 0, which makes the entry read
                            ' from the beginning below.
                            If IsNumeric(aSplit(5)) Then
                                DORRORIALastRowId = CLng(aSplit(5))
                            Else
                                DORRORIALastRowId = 0
                            End If
                            DORRORIALastRowString = aSplit(6)

                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) DORRORIAPortServer=" & sDORRORIAPortServerS)
                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) DORRORIAServer=" & sDORRORIAServer)
                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) DORRORIAFullPath=" & DORRORIAFullPath)
                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) bLSTCignore=" & bLSTCignore.ToString)
                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) DORRORIALastRowID=" & DORRORIALastRowId)
                            DebugLog(Now & " Debug log (ProcessDORRORIA exe) strDORRORIALastRowString=" & DORRORIALastRowString)
                        Else
                            ' IMPORT always starts from row 0 of the command-line file and never
                            ' ignores it.
                            DORRORIALastRowId = 0
                            bLSTCignore = False
                            DORRORIAFullPath = sLogFileName
                        End If

                        Dim bFromTheBeginning As Boolean

                        ' A read starts from the beginning exactly when the saved row id is 0.
                        If DORRORIALastRowId = 0 Then
                            bFromTheBeginning = True
                        Else
                            bFromTheBeginning = False
                        End If

                        If Not bLSTCignore Then
                            If File.Exists(DORRORIAFullPath) Then
                                ' The log is copied to LSTCdata.log in the temporary folder, and
                                ' both reads below work on that copy.
                                Dim tempPath As String = MyGetTempPath()
                                tempPath += "LSTCdata.log"

                                ' The True argument overwrites any copy left by an earlier entry
                                ' or run.
                                My.Computer.FileSystem.CopyFile(DORRORIAFullPath, tempPath, True)

                                Dim bTempPath As Boolean
                                ' bTempPath records whether the copy exists. Only then is the copy
                                ' deleted after reading; otherwise the original file is read in
                                ' its place and kept.
                                If Not File.Exists(tempPath) Then
                                    tempPath = DORRORIAFullPath
                                    bTempPath = False
                                Else
                                    bTempPath = True
                                End If


                                DebugLog(Now & " Debug log (ProcessDORRORIA exe) tempPath=" & tempPath)


                                ' The saved row id and row strings go in with the start flag. The
                                ' returned table replaces dtLog and is what Flexdebug reads next.
                                dtLog.Clear()
                                dtLog = lcrlog.fillDataTable(bFromTheBeginning, tempPath, 0.0, DORRORIALastRowId, DORRORIALastRowString, 0, DORRORIAFirstRowString_tmp, dtLog)
                                ' When DORRORIALastRowString comes back as the re-read marker, the
                                ' saved position is thrown away. The same copy is then read again
                                ' with row id 0 and empty row strings.
                                If DORRORIALastRowString = "FENROTOR World Re-read this log" Then
                                    bFromTheBeginning = True
                                    DORRORIALastRowId = 0
                                    DORRORIALastRowString = ""
                                    DORRORIAFirstRowString_tmp = ""
                                    dtLog = lcrlog.fillDataTable(bFromTheBeginning, tempPath, 0.0, DORRORIALastRowId, DORRORIALastRowString, 0, DORRORIAFirstRowString_tmp, dtLog)
                                End If

                                ' Get DORRORIA logged feature usage
                                ds = lcrlog.Flexdebug(dtLog)

                                ' The checks guard against a reader result with no tables or
                                ' without a "Detailed" table, in which case no session rows are
                                ' added.
                                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso Not ds.Tables("Detailed") Is Nothing Then
                                    DebugLog(Now & " Debug log (ProcessDORRORIA exe) Row Count2=" & ds.Tables("Detailed").Rows.Count)

                                    For Each selectedRow As DataRow In ds.Tables("Detailed").Rows

                                        Dim sUserName, sUserHost, sFeature As String
                                        ' User, host and feature come from the fAction object
                                        ' stored in the row's Action column, filled through
                                        ' GetProperties into the three locals.
                                        CType(selectedRow("Action"), fAction).mUser.GetProperties(sUserName, sUserHost, sFeature)
                                        ' A row with both In and Out is a complete session and
                                        ' goes straight to the closed-session table.
                                        If Not IsDBNull(selectedRow("In")) And Not IsDBNull(selectedRow("Out")) Then
                                            dtRowtmp = dtDetailedLogTable.NewRow
                                            dtRowtmp("PortAtServer") = sPort & "@" & sDORRORIAServer
                                            dtRowtmp("Port") = sPort
                                            dtRowtmp("Server") = sDORRORIAServer
                                            dtRowtmp("Feature") = sFeature
                                            ' Formatting to "yyyy-MM-dd HH:mm" and converting back
                                            ' drops the seconds; for example 14:05:37 becomes
                                            ' 14:05:00. Both dates are cut this way, so pairing
                                            ' later compares whole minutes.
                                            dtRowtmp("SnapShotDate") = CDate(Format(CDate(selectedRow("In")), "yyyy-MM-dd HH:mm"))
                                            dtRowtmp("UserName") = sUserName
                                            dtRowtmp("UserHost") = sUserHost
                                            dtRowtmp("Display") = ""
                                            dtRowtmp("CheckedOutDate") = CDate(Format(CDate(selectedRow("Out")), "yyyy-MM-dd HH:mm"))
                                            ' The row's ID is kept as LicHandle. It is one of the
                                            ' five fields that must match when a check-in is
                                            ' paired with a stored checkout.
                                            dtRowtmp("LicHandle") = selectedRow("ID")
                                            dtRowtmp("Licenses") = CInt(selectedRow("Licenses"))
                                            dtRowtmp("LicenseSystem") = "DORRORIA"
                                            dtDetailedLogTable.Rows.Add(dtRowtmp)
                                        ElseIf Not IsDBNull(selectedRow("In")) And IsDBNull(selectedRow("Out")) Then
                                            dtRowtmp = dtDetailedLogTableAppend.NewRow
                                            dtRowtmp("PortAtServer") = sPort & "@" & sDORRORIAServer
                                            dtRowtmp("Port") = sPort
                                            dtRowtmp("Server") = sDORRORIAServer
                                            dtRowtmp("Feature") = sFeature
                                            dtRowtmp("SnapShotDate") = CDate(Format(CDate(selectedRow("In")), "yyyy-MM-dd HH:mm"))
                                            dtRowtmp("UserName") = sUserName
                                            dtRowtmp("UserHost") = sUserHost
                                            dtRowtmp("Display") = ""
                                            dtRowtmp("LicHandle") = selectedRow("ID")
                                            dtRowtmp("Licenses") = CInt(selectedRow("Licenses"))
                                            dtRowtmp("LicenseSystem") = "DORRORIA"
                                            dtDetailedLogTableAppend.Rows.Add(dtRowtmp)
                                        End If

                                    Next
                                End If

                                ' ds.Tables(1) holds denial summaries. If ds is Nothing because
                                ' the reader failed, the exception is caught below and logged as a
                                ' denial-saving error.
                                Try
                                    DebugLog(Now & " DORRORIA rows for number of denials found: " & ds.Tables(1).Rows.Count.ToString)
                                    Dim dMissingDate As DateTime
                                    Dim FirstDenialDate_tmp, LastDenialDate_tmp, OUT_tmp As DateTime

                                    ' Missing FirstDenial, LastDenial or OUT values are sent as 1
                                    ' January 2001, so the Add functions always receive a date.
                                    dMissingDate = DateSerial(2001, 1, 1)
                                    For Each selectedRow As DataRow In ds.Tables(1).Rows
                                        Dim sUserName, sUserHost, sFeature As String

                                        ' Column 0 holds an fUserHostFeature object, which
                                        ' supplies the user, host and feature for the denial row.
                                        CType(selectedRow(0), fUserHostFeature).GetProperties(sUserName, sUserHost, sFeature)


                                        If IsDBNull(selectedRow("FirstDenial")) Then
                                            FirstDenialDate_tmp = dMissingDate
                                        Else
                                            FirstDenialDate_tmp = CDate(selectedRow("FirstDenial"))
                                        End If
                                        If IsDBNull(selectedRow("LastDenial")) Then
                                            LastDenialDate_tmp = dMissingDate
                                        Else
                                            LastDenialDate_tmp = CDate(selectedRow("LastDenial"))
                                        End If
                                        If IsDBNull(selectedRow("OUT")) Then
                                            OUT_tmp = dMissingDate
                                        Else
                                            OUT_tmp = CDate(selectedRow("OUT"))
                                        End If

                                        ' Denials are written here, one call per row, before and
                                        ' apart from the Append call. So they are stored even when
                                        ' the later Append fails and the registry position is not
                                        ' advanced.
                                        If Not IsNothing(cnn1) Then
                                            MDB_AddDeniedUserLog(cnn1, sUserName, sUserHost, sFeature, FirstDenialDate_tmp, LastDenialDate_tmp, OUT_tmp, CInt(selectedRow("Denials")))
                                        Else
                                            SQLServer_AddDeniedUserLog(sqlConn, sUserName, sUserHost, sFeature, FirstDenialDate_tmp, LastDenialDate_tmp, OUT_tmp, CInt(selectedRow("Denials")))
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrLog(Now & " Error saving DORRORIA denial data. " & ex.Message)
                                End Try

                                Dim end_timeDORRORIA As Date = Now

                                dtLog.Clear()
                                ' The second read uses row id 0 and empty row strings, the same
                                ' values the re-read case uses to start over. From it, only rows
                                ' with Out and no In are kept, as checkouts still open.
                                dtLog = lcrlog.fillDataTable(bFromTheBeginning, tempPath, 0.0, 0, "", 0, "", dtLog)


                                ds = lcrlog.Flexdebug(dtLog)

                                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso Not ds.Tables("Detailed") Is Nothing Then
                                    DebugLog(Now & " Debug log (ProcessDORRORIA exe) Row Count2=" & ds.Tables("Detailed").Rows.Count)

                                    For Each selectedRow As DataRow In ds.Tables("Detailed").Rows

                                        ' Out with no In is a checkout that has no check-in yet.
                                        ' It is saved without a SnapShotDate for pairing on a
                                        ' later run.
                                        If IsDBNull(selectedRow("In")) And Not IsDBNull(selectedRow("Out")) Then
                                            Dim sUserName, sUserHost, sFeature As String
                                            CType(selectedRow("Action"), fAction).mUser.GetProperties(sUserName, sUserHost, sFeature)

                                            dtRowtmp = dtDetailedLogTablePrev.NewRow
                                            dtRowtmp("PortAtServer") = sPort & "@" & sDORRORIAServer
                                            dtRowtmp("Port") = sPort
                                            dtRowtmp("Server") = sDORRORIAServer
                                            dtRowtmp("Feature") = sFeature
                                            dtRowtmp("UserName") = sUserName
                                            dtRowtmp("UserHost") = sUserHost
                                            dtRowtmp("Display") = ""
                                            ' The checkout time is cut to the minute, as in the
                                            ' first read, so later comparisons with check-in times
                                            ' line up.
                                            dtRowtmp("CheckedOutDate") = CDate(Format(CDate(selectedRow("Out")), "yyyy-MM-dd HH:mm"))
                                            dtRowtmp("LicHandle") = selectedRow("ID")
                                            dtRowtmp("Licenses") = CInt(selectedRow("Licenses"))
                                            dtRowtmp("LicenseSystem") = "DORRORIA"
                                            dtDetailedLogTablePrev.Rows.Add(dtRowtmp)
                                        End If

                                    Next

                                End If


                                Try
                                    ' Only the copy made above is deleted. A failure here is
                                    ' ignored so it cannot abort the entry.
                                    If bTempPath Then
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    End If
                                Catch ex As Exception
                                End Try

                                Try
                                    DebugLog(Now & " Debug log (ProcessDORRORIA exe) dtFeatureUsage.Rows.Count: " & dtFeatureUsage.Rows.Count.ToString)
                                    DebugLog(Now & " Debug log (ProcessDORRORIA exe) dtDetailedLogTablePrev.Rows.Count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                                Catch ex As Exception
                                End Try

                            Else
                                ' A missing file is written to both the debug log and the error
                                ' log with its path.
                                DebugLog(Now & " Error in ProcessDORRORIA: file not found: " & DORRORIAFullPath)

                                ErrLog(Now & " Error in ProcessDORRORIA: file not found: " & DORRORIAFullPath)

                            End If

                        End If ' If Not bIgnore Then


                        ' An entry whose log was missing or ignored keeps its position.
                        If arg = "SERVICE" AndAlso ds IsNot Nothing Then
                            ' The first five fields are written back as they were read, including
                            ' the ignore flag as typed. The row id and row string come from row 0
                            ' of the LastUsed table in ds, which by now is the result of the
                            ' second read. For example, "...\tFALSE\t1250\t<row>" may become
                            ' "...\tFALSE\t1310\t<newer row>".
                            LSTClicenses(i) = sDORRORIAPortServerS & vbTab & sDORRORIAServer &
                                vbTab & sLSTCport & vbTab & DORRORIAFullPath & vbTab &
                                aSplit(4) & vbTab &
                                ds.Tables("LastUsed").Rows(0).Item("LastRowId").ToString & vbTab & ds.Tables("LastUsed").Rows(0).Item("LastRowString")

                        End If



                    Catch ex As Exception
                        ' The entry index is logged with the message, and the loop moves on to the
                        ' next entry.
                        ErrLog(Now & " Error In ProcessDORRORIA inner2 (i=" & i.ToString & ") :  " & ex.Message)
                    End Try
                Next
            End If
        Catch ex As Exception
            ErrLog(Now & " Error in ProcessDORRORIA inner: " & ex.Message)
        End Try
        DebugLog(Now & " DORRORIA database connection ready")

        ' Pairing runs only when at least one check-in was found without its checkout.
        If Not dtDetailedLogTableAppend Is Nothing AndAlso dtDetailedLogTableAppend.Rows.Count > 0 Then
            DebugLog(Now & " DORRORIA AppendToMDB 2a")
            Try

                ' Both tables are created at the start, so these conditions reduce to which
                ' connection type is in use. The loaded rows replace the empty clone.
                If spath <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                    dtDetailedLogTableTmp = MDBGetLogTablePrev(cnn1)


                ElseIf connectStringServer <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                    dtDetailedLogTableTmp = SQLServer_GetLogTablePrev(sqlConn)

                ElseIf connectStringServerWithoutPasword <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                    dtDetailedLogTableTmp = SQLServer_GetLogTablePrev(sqlConn)
                End If

            Catch ex As Exception
                ErrLog(Now & " Error in DORRORIA GetLogTablePrev: " & ex.ToString)
            End Try
            DebugLog(Now & " DORRORIA AppendToMDB 2b")

            Try
                Dim j As Integer
                ' Each stored checkout is compared with the pending check-ins in turn. The first
                ' check-in with the same Server, Feature, UserName, UserHost and LicHandle,
                ' compared as text, ends the inner loop. A closed row is added only when the
                ' checkout is not later than the check-in; for example, a stored checkout at 09:00
                ' with handle 42 and a check-in at 11:30 with handle 42 give one row.
                For i = 0 To dtDetailedLogTableTmp.Rows.Count - 1

                    For j = 0 To dtDetailedLogTableAppend.Rows.Count - 1
                        If IsDBNull(dtDetailedLogTableAppend.Rows(j)("Server")) = False AndAlso _
                            (dtDetailedLogTableTmp.Rows(i)("Server").ToString = dtDetailedLogTableAppend.Rows(j)("Server").ToString And _
                            dtDetailedLogTableTmp.Rows(i)("Feature").ToString = dtDetailedLogTableAppend.Rows(j)("Feature").ToString And _
                            dtDetailedLogTableTmp.Rows(i)("UserName").ToString = dtDetailedLogTableAppend.Rows(j)("UserName").ToString And _
                            dtDetailedLogTableTmp.Rows(i)("UserHost").ToString = dtDetailedLogTableAppend.Rows(j)("UserHost").ToString And _
                            dtDetailedLogTableTmp.Rows(i)("LicHandle").ToString = dtDetailedLogTableAppend.Rows(j)("LicHandle").ToString) Then

                            ' The check-in pairs a stored checkout that began no later (both cut
                            ' to whole minutes); it once had to fall in the checkout's minute.
                            If CDate(dtDetailedLogTableTmp.Rows(i)("CheckedOutDate")) <= CDate(dtDetailedLogTableAppend.Rows(j)("SnapShotDate")) Then
                                ' The new row takes the check-in time from the pending check-in
                                ' and every other value from the stored checkout, including
                                ' LingerDate and LicenseSystem. LicenseType is set to "".
                                dtRowtmp = dtDetailedLogTable.NewRow
                                dtRowtmp("PortAtServer") = dtDetailedLogTableTmp.Rows(i)("PortAtServer")
                                dtRowtmp("Port") = dtDetailedLogTableTmp.Rows(i)("Port")
                                dtRowtmp("Server") = dtDetailedLogTableTmp.Rows(i)("Server")
                                dtRowtmp("Feature") = dtDetailedLogTableTmp.Rows(i)("Feature")
                                dtRowtmp("SnapShotDate") = dtDetailedLogTableAppend.Rows(j)("SnapShotDate")
                                dtRowtmp("UserName") = dtDetailedLogTableTmp.Rows(i)("UserName")
                                dtRowtmp("UserHost") = dtDetailedLogTableTmp.Rows(i)("UserHost")
                                dtRowtmp("Display") = ""
                                dtRowtmp("CheckedOutDate") = dtDetailedLogTableTmp.Rows(i)("CheckedOutDate")
                                dtRowtmp("LingerDate") = dtDetailedLogTableTmp.Rows(i)("LingerDate")
                                dtRowtmp("LicHandle") = dtDetailedLogTableTmp.Rows(i)("LicHandle")
                                dtRowtmp("LicenseType") = ""
                                dtRowtmp("Licenses") = dtDetailedLogTableTmp.Rows(i)("Licenses")
                                dtRowtmp("LicenseSystem") = dtDetailedLogTableTmp.Rows(i)("LicenseSystem")
                                dtDetailedLogTable.Rows.Add(dtRowtmp)
                            End If
                            Exit For
                        End If

                    Next
                Next

                Try
                    DebugLog(Now & " DORRORIA Debug log (ProcessDORRORIA exe) dtDetailedLogTable.Rows.Count: " & dtDetailedLogTable.Rows.Count.ToString)
                Catch
                End Try

            Catch ex As Exception
                ErrLog(Now & " Error in DORRORIA: comp " & ex.ToString)
            End Try
        End If ' If Not dtDetailedLogTableAppend Is Nothing AndAlso dtDetailedLogTableAppend.Rows.Count > 0 Then
        DebugLog(Now & " DORRORIA AppendToMDB 2c")

        Try

            ' When open checkouts were found they are stored for the next run. When none were
            ' found the stored DORRORIA rows are cleared, so earlier open entries are not paired again.
            If Not dtDetailedLogTablePrev Is Nothing AndAlso dtDetailedLogTablePrev.Rows.Count > 0 Then
                DebugLog(Now & " DORRORIA PutLogTablePrev append count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                If spath <> String.Empty Then

                    ' The open checkouts from every entry of this pass are handed over together.
                    MDBPutLogTablePrev(cnn1, dtDetailedLogTablePrev)

                ElseIf connectStringServer <> String.Empty Then

                    SQLServer_PutLogTablePrev(sqlConn, sqlTrans, dtDetailedLogTablePrev)

                ElseIf connectStringServerWithoutPasword <> String.Empty Then

                    SQLServer_PutLogTablePrev(sqlConn, sqlTrans, dtDetailedLogTablePrev)
                End If


            Else
                If spath <> String.Empty Then
                    ' Clearing is limited to rows of the "DORRORIA" licence system.
                    MDBClearLogTablePrev(cnn1, "DORRORIA")
                ElseIf connectStringServer <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "DORRORIA")
                ElseIf connectStringServerWithoutPasword <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "DORRORIA")
                End If

            End If

        Catch ex As Exception
            ErrLog(Now & " Error in DORRORIA PutLogTablePrev: " & ex.ToString)
        End Try
        DebugLog(Now & " DORRORIA PutLogTablePrev ready")

        If Not dtDetailedLogTable Is Nothing AndAlso dtDetailedLogTable.Rows.Count > 0 Then
            DebugLog(Now & " DORRORIA dtDetailedLogTable count: " & dtDetailedLogTable.Rows.Count.ToString)
        End If
        If Not dtFeatureUsage Is Nothing AndAlso dtFeatureUsage.Rows.Count > 0 Then
            DebugLog(Now & " DORRORIA dtFeatureUsage count: " & dtFeatureUsage.Rows.Count.ToString)
        End If
        Try
            Dim bStored As Boolean

            If spath <> String.Empty Then
                ' dtDetailedLogTable is passed as both the All and the Tmp table. The same rows
                ' therefore feed the borrowed-licence count and the detailed inserts. dTimeStamp
                ' is still the polling start here.
                bStored = AppendToMDB(cnn1, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf connectStringServer <> String.Empty Then
                bStored = AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf connectStringServerWithoutPasword <> String.Empty Then
                bStored = AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            End If

            ' The read positions are written back only once the rows are stored, so lines whose
            ' rows failed to store are read again on the next run.
            If bStored AndAlso arg = "SERVICE" AndAlso LSTClicenses IsNot Nothing Then
                ' Registry.SetValue with a String array stores a multi-string value, the same form
                ' that is read at the start of SERVICE mode.
                Registry.SetValue(sRegLoc, "LSTClicenses", LSTClicenses)
            End If

        Catch ex As Exception
            ErrLog(Now & " Error in DORRORIA AppendTo1: " & ex.ToString)
        End Try

        ' The connection is closed in the same order of preference used to open it: .mdb path
        ' first, then the two server strings.
        If spath <> String.Empty Then
            MDB_CloseDB(cnn1)
        ElseIf connectStringServer <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        ElseIf connectStringServerWithoutPasword <> String.Empty Then

            SQLServer_CloseDB(sqlConn)
        End If

        dtFeatureUsage = Nothing
        dtDetailedLogTable = Nothing
        lmstatError = Nothing

    End Sub

    ' Append data to MDB database
    ' Main differences between this and the JLI version is that costs are not calculated for DORRORIA
    ' Another diffrence is that the lingering fields are stored in this version.
    Private Function AppendToMDB(ByVal cnn1 As OleDbConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, _
                      ByVal dtDetailedLogTableAll As System.Data.DataTable, _
                      ByVal dtDetailedLogTableTmp As System.Data.DataTable, _
                      ByVal dtFeatureUsage As System.Data.DataTable) As Boolean

        ' Stores in two phases. First it makes one MDB_AddToLog call per feature-usage row,
        ' outside any transaction. Then it writes every detailed row inside a single OleDb
        ' transaction. It returns True only after the commit; any failure is logged and gives
        ' False.
        Dim myTrans As OleDbTransaction
        Dim drv, drv_DetailedLogTable As DataRowView
        Dim dv_FeatureUsage As DataView
        Dim dv_DetailedLogTableTmp As DataView
        Dim dv_DetailedLogTableAll As DataView
        Dim iCount As Integer
        Dim sServer As String
        Try
            dv_FeatureUsage = New DataView(dtFeatureUsage)
            ' Sorting by PortAtServer and Feature decides the order in which log records are
            ' added.
            dv_FeatureUsage.Sort = "PortAtServer,Feature"
            dv_DetailedLogTableTmp = New DataView(dtDetailedLogTableTmp)
            dv_DetailedLogTableAll = New DataView(dtDetailedLogTableAll)
            ' Insert new record in tblLog
            For Each drv In dv_FeatureUsage
                ' Rows with a blank feature are skipped here; the SQL Server version does not skip
                ' them.
                If drv("Feature").ToString() = "" Then Continue For
                iCount = 0
                ' Borrowed licences are counted only for base features, those without " @ ", that
                ' have an available count. The filter matches the same PortAtServer with the exact
                ' feature or "feature @ anything"; for example, feature solver counts rows
                ' "solver" and "solver @ x". Single quotes in the feature are doubled so the
                ' filter text stays valid.
                If InStr(drv("Feature").ToString(), " @ ") = 0 And drv("AvailableLicences").ToString() <> "" Then
                    dv_DetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drv("PortAtServer").ToString() & "' AND (Feature LIKE '" & _
                        drv("Feature").ToString().Replace("'", "''") & "' OR Feature LIKE '" & drv("Feature").ToString().Replace("'", "''") & " @ *')"
                    For Each drv_DetailedLogTable In dv_DetailedLogTableAll
                        ' DBNull is not a date, so only rows with a LingerDate are counted.
                        If IsDate(drv_DetailedLogTable("LingerDate")) Then
                            iCount = iCount + 1
                        End If
                    Next

                End If
                ' The server is the text after "@" up to the first comma; for example
                ' "31010@host1,host2" gives "host1".
                sServer = drv("PortAtServer").ToString().Split("@")(1).Split(",")(0)
                dTimeStamp = drv("DateTime")
                ' When AvailableLicences is empty, the record is written with 0 available and 0
                ' borrowed.
                If drv("AvailableLicences").ToString() <> "" Then
                    Call MDB_AddToLog(cnn1, sServer, dTimeStamp, drv("Feature").ToString(), CInt(drv("AvailableLicences")), CInt(drv("UsedLicences")), iCount)
                Else
                    Call MDB_AddToLog(cnn1, sServer, dTimeStamp, drv("Feature").ToString(), 0, CInt(drv("UsedLicences")), 0)
                End If
            Next

            myTrans = cnn1.BeginTransaction()
            Try
                For Each drv_DetailedLogTable In dv_DetailedLogTableTmp

                    ' An empty or null Licenses value is set to 0 so that the CInt below receives
                    ' a number.
                    If IsDBNull(drv_DetailedLogTable("Licenses")) = True Or drv_DetailedLogTable("Licenses").ToString() = "" Then
                        drv_DetailedLogTable("Licenses") = 0
                    End If


                    If drv_DetailedLogTable("LicenseSystem").ToString() = "DORRORIA" Then
                        dTimeStamp = drv_DetailedLogTable("SnapShotDate")
                    End If

                    ' Rows with any Reserved text are not written. Rows built in DORRORIA never
                    ' set Reserved, so all of them pass this test.
                    If drv_DetailedLogTable("Reserved").ToString() = "" Then
                        ' When LingerDate is empty, 1 January 1970 is sent in its place. Otherwise
                        ' the stored linger date is passed on.
                        If drv_DetailedLogTable("LingerDate").ToString() = "" Then

                            Call MDB_AddDetailedUserLog(cnn1, myTrans, _
                                drv_DetailedLogTable("Server").ToString(), _
                                drv_DetailedLogTable("Feature").ToString(), _
                                drv_DetailedLogTable("UserName").ToString(), _
                                drv_DetailedLogTable("UserHost").ToString, _
                                drv_DetailedLogTable("SnapShotDate"), _
                                #1/1/1970#, _
                                drv_DetailedLogTable("CheckedOutDate"), _
                                drv_DetailedLogTable("LicHandle").ToString, _
                                CInt(drv_DetailedLogTable("Licenses")))
                        Else

                            Call MDB_AddDetailedUserLog(cnn1, myTrans, _
                                drv_DetailedLogTable("Server").ToString(), _
                                drv_DetailedLogTable("Feature").ToString(), _
                                drv_DetailedLogTable("UserName").ToString(), _
                                drv_DetailedLogTable("UserHost").ToString, _
                                drv_DetailedLogTable("SnapShotDate"), _
                                drv_DetailedLogTable("LingerDate"), _
                                drv_DetailedLogTable("CheckedOutDate"), _
                                drv_DetailedLogTable("LicHandle").ToString, _
                                CInt(drv_DetailedLogTable("Licenses")))

                        End If
                    End If

                Next

                ' Commit the changes
                myTrans.Commit()
                ' Reached only when every detailed row was added without an exception.
                Return True
            Catch
                ' Rollback the changes; the error is logged below
                myTrans.Rollback()
                ' The rethrow carries the error to the outer Catch, which logs it and falls
                ' through to Return False.
                Throw
            End Try
        Catch ex As Exception
            ErrLog(Now & " Error in DORRORIA AppendToMDB: " & ex.ToString)
        End Try
        Return False
    End Function

    ' Append data to SQL Server database
    ' Main differences between this and the JLI version is that costs are not calculated for DORRORIA
    ' Another diffrence is that the lingering fields are stored in this version.
    Private Function AppendToSQLServer(ByVal sqlConn As SqlConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, _
                      ByVal dtDetailedLogTableAll As System.Data.DataTable, _
                      ByVal dtDetailedLogTableTmp As System.Data.DataTable, _
                      ByVal dtFeatureUsage As System.Data.DataTable) As Boolean

        ' Follows the Access version, with four differences: blank features are not skipped, the
        ' transaction is ReadUncommitted, four lookup tables are probed once before the inserts,
        ' and non-DORRORIA rows are stamped with dTimeStamp. It returns True only after the
        ' commit.
        Dim myTrans As SqlTransaction
        Dim drv, drv_DetailedLogTable As DataRowView
        Dim dv_FeatureUsage As DataView
        Dim dv_DetailedLogTableTmp As DataView
        Dim dv_DetailedLogTableAll As DataView

        Dim userDetailsEmpty, hostCountEmpty, appNameEmpty, serverNameEmpty As Boolean
        Dim SqlCommand As SqlClient.SqlCommand

        Dim iCount As Integer
        Dim sServer As String
        Try
            dv_FeatureUsage = New DataView(dtFeatureUsage)
            dv_FeatureUsage.Sort = "PortAtServer,Feature"
            dv_DetailedLogTableTmp = New DataView(dtDetailedLogTableTmp)
            dv_DetailedLogTableAll = New DataView(dtDetailedLogTableAll)

            ' Insert new record in tblLog
            For Each drv In dv_FeatureUsage
                ' The borrowed-licence count is built exactly as in AppendToMDB.
                iCount = 0
                If InStr(drv("Feature").ToString(), " @ ") = 0 And drv("AvailableLicences").ToString() <> "" Then
                    dv_DetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drv("PortAtServer").ToString() & "' AND (Feature LIKE '" & _
                        drv("Feature").ToString().Replace("'", "''") & "' OR Feature LIKE '" & drv("Feature").ToString().Replace("'", "''") & " @ *')"
                    For Each drv_DetailedLogTable In dv_DetailedLogTableAll
                        If IsDate(drv_DetailedLogTable("LingerDate")) Then
                            iCount = iCount + 1
                        End If
                    Next
                End If
                sServer = drv("PortAtServer").ToString().Split("@")(1).Split(",")(0)
                ' Each feature row overwrites dTimeStamp. After this loop it holds the last row's
                ' DateTime, or the polling start when there were no rows.
                dTimeStamp = drv("DateTime")
                If drv("AvailableLicences").ToString() <> "" Then
                    Call SQLServer_AddToLog(sqlConn, sServer, dTimeStamp, drv("Feature").ToString(), CInt(drv("AvailableLicences")), CInt(drv("UsedLicences")), iCount)
                Else
                    Call SQLServer_AddToLog(sqlConn, sServer, dTimeStamp, drv("Feature").ToString(), 0, CInt(drv("UsedLicences")), 0)
                End If
            Next

            ' A single command object carries the transaction, so every probe and insert below
            ' runs inside it.
            SqlCommand = New SqlClient.SqlCommand
            ' One transaction covers all detailed rows. Any failure rolls back every row of this
            ' call, is logged and makes the call return False.
            myTrans = sqlConn.BeginTransaction(Data.IsolationLevel.ReadUncommitted)
            SqlCommand.Transaction = myTrans
            SqlCommand.Connection = sqlConn
            Try
                ' Insert new record in tblDetailedLog

                SqlCommand.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                ' ExecuteScalar returns Nothing when the query yields no row, so each flag is True
                ' for an empty table. The flags are computed once, before any insert, and rows
                ' added by this loop do not change them.
                userDetailsEmpty = (SqlCommand.ExecuteScalar Is Nothing)

                SqlCommand.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                hostCountEmpty = (SqlCommand.ExecuteScalar Is Nothing)

                SqlCommand.CommandText = "SELECT TOP(1) * FROM tblAppName"
                appNameEmpty = (SqlCommand.ExecuteScalar Is Nothing)

                SqlCommand.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                serverNameEmpty = (SqlCommand.ExecuteScalar Is Nothing)

                For Each drv_DetailedLogTable In dv_DetailedLogTableTmp

                    If IsDBNull(drv_DetailedLogTable("Licenses")) = True Or drv_DetailedLogTable("Licenses").ToString() = "" Then
                        drv_DetailedLogTable("Licenses") = 0
                    End If


                    ' DORRORIA rows use their own snapshot time. Other rows get dTimeStamp, which by
                    ' then holds the last DORRORIA snapshot, the last feature usage time, or the
                    ' polling start time, in that order of preference.
                    If drv_DetailedLogTable("LicenseSystem").ToString() = "DORRORIA" Then
                        dTimeStamp = drv_DetailedLogTable("SnapShotDate")
                    End If

                    If drv_DetailedLogTable("Reserved").ToString() = "" Then
                        If drv_DetailedLogTable("LingerDate").ToString() = "" Then
                            ' DORRORIA rows keep their own SnapShotDate; other licence systems get
                            ' dTimeStamp as described above.
                            If drv_DetailedLogTable("LicenseSystem").ToString() = "DORRORIA" Then
                                SQLServer_AddDetailedUserLog(sqlConn, SqlCommand, drv_DetailedLogTable("Server").ToString(), _
                                    drv_DetailedLogTable("Feature").ToString(), _
                                    drv_DetailedLogTable("UserName").ToString(), _
                                    drv_DetailedLogTable("UserHost").ToString, _
                                    drv_DetailedLogTable("SnapShotDate"), _
                                    #1/1/1970#, _
                                    drv_DetailedLogTable("CheckedOutDate"), _
                                    drv_DetailedLogTable("LicHandle").ToString, _
                                    CInt(drv_DetailedLogTable("Licenses")), _
                                    userDetailsEmpty, hostCountEmpty, appNameEmpty, serverNameEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, SqlCommand, drv_DetailedLogTable("Server").ToString(), _
                                    drv_DetailedLogTable("Feature").ToString(), _
                                    drv_DetailedLogTable("UserName").ToString(), _
                                    drv_DetailedLogTable("UserHost").ToString, _
                                    dTimeStamp, _
                                    #1/1/1970#, _
                                    drv_DetailedLogTable("CheckedOutDate"), _
                                    drv_DetailedLogTable("LicHandle").ToString, _
                                    CInt(drv_DetailedLogTable("Licenses")), _
                                    userDetailsEmpty, hostCountEmpty, appNameEmpty, serverNameEmpty)
                            End If
                        Else
                            ' The same split for rows that do have a LingerDate, which is passed
                            ' on as stored.
                            If drv_DetailedLogTable("LicenseSystem").ToString() = "DORRORIA" Then
                                SQLServer_AddDetailedUserLog(sqlConn, SqlCommand, drv_DetailedLogTable("Server").ToString(), _
                                    drv_DetailedLogTable("Feature").ToString(), _
                                    drv_DetailedLogTable("UserName").ToString(), _
                                    drv_DetailedLogTable("UserHost").ToString, _
                                    drv_DetailedLogTable("SnapShotDate"), _
                                    drv_DetailedLogTable("LingerDate"), _
                                    drv_DetailedLogTable("CheckedOutDate"), _
                                    drv_DetailedLogTable("LicHandle").ToString, _
                                    CInt(drv_DetailedLogTable("Licenses")), _
                                    userDetailsEmpty, hostCountEmpty, appNameEmpty, serverNameEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, SqlCommand, drv_DetailedLogTable("Server").ToString(), _
                                    drv_DetailedLogTable("Feature").ToString(), _
                                    drv_DetailedLogTable("UserName").ToString(), _
                                    drv_DetailedLogTable("UserHost").ToString, _
                                    dTimeStamp, _
                                    drv_DetailedLogTable("LingerDate"), _
                                    drv_DetailedLogTable("CheckedOutDate"), _
                                    drv_DetailedLogTable("LicHandle").ToString, _
                                    CInt(drv_DetailedLogTable("Licenses")), _
                                    userDetailsEmpty, hostCountEmpty, appNameEmpty, serverNameEmpty)
                            End If
                        End If
                    End If

                Next

                ' Commit the changes
                myTrans.Commit()
                ' Reached only after every detailed row was added and the commit succeeded.
                Return True
            Catch
                ' Rollback the changes; the error is logged below
                myTrans.Rollback()
                ' The rethrow sends the error to the outer Catch, which logs it; the function then
                ' returns False.
                Throw
            End Try
        Catch ex As Exception
            ErrLog(Now & " Error in DORRORIA AppendToSQLServer: " & ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Shifts each character code by 128: codes below 128 go up and codes above 128 go down. For
    ''' example, "A" (65) becomes code 193, and applying the function again gives 65. Text is ByVal,
    ''' so the Mid$ assignment changes only the local copy that is returned.
    ''' </summary>
    Private Function SimpleCrypt(ByVal Text As String) As String
        ' Function for extra simple encryption / decryption
        Dim charasc As String = ""

        For k = 1 To Len(Text)
            If Asc(Mid(Text, k, 1)) < 128 Then
                charasc = Asc(Mid(Text, k, 1)) + 128
            ElseIf (Asc(Mid(Text, k, 1)) > 128) Then
                charasc = Asc(Mid(Text, k, 1)) - 128
            End If
            Mid$(Text, k, 1) = Chr(charasc)
        Next k
        SimpleCrypt = Text
    End Function


    ' Get IPv4 address of a host passed by name
    Function GetIPv4(ByVal host As String) As String

        ' Returns the first IPv4 address in the order DNS lists them, or "" when there is none or
        ' the lookup raises a SocketException. Exceptions of other types are not caught here.
        Dim IPAd As System.Net.IPAddress
        Dim IPAddresses() As System.Net.IPAddress

        Try
            IPAddresses = System.Net.Dns.GetHostEntry(host).AddressList
            For Each IPAd In IPAddresses
                If IPAd.AddressFamily.ToString() = "InterNetwork" Then
                    Return IPAd.ToString()
                End If
            Next
        Catch ex As System.Net.Sockets.SocketException
            Return ""
        End Try

        Return ""

    End Function
    ' Get IPv6 address of a host passed by name
    Function GetIPv6(ByVal host As String) As String

        ' Same as GetIPv4 but for the first IPv6 address. Here any exception gives "".
        Dim IPAd As System.Net.IPAddress
        Dim IPAddresses() As System.Net.IPAddress

        Try
            IPAddresses = System.Net.Dns.GetHostEntry(host).AddressList
            For Each IPAd In IPAddresses
                If IPAd.AddressFamily.ToString() = "InterNetworkV6" Then
                    Return IPAd.ToString()
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try

        Return ""

    End Function

    ' Ping hosts with borrowed licenses and store the results in tblPingedhosts
    Private Sub PingHosts(ByVal dtDetailedLogTable As System.Data.DataTable)

        ' Pings the host of each borrowed licence and records OK or ERR with the current time. It
        ' writes through the cnn1 or sqlConn field, chosen in that order, so it stores results
        ' only while one of them is open. When neither is set, rows are pinged but nothing is
        ' stored.
        Dim drv As DataRowView
        Dim dv_LingerDate As DataView

        Try
            dv_LingerDate = New DataView(dtDetailedLogTable)
            ' Only rows with a LingerDate count as borrowed licences.
            dv_LingerDate.RowFilter = "LingerDate Is Not Null"
            DebugLog(Now & " Number of rows with borrowed licenses: " & dv_LingerDate.Count)
            For Each drv In dv_LingerDate

                Dim success As Boolean = False
                Dim hostname As String = drv("UserHost").ToString()

                ' The loop makes one attempt. Raising its upper bound adds retries, and the loop
                ' stops at the first success.
                For iCount = 1 To 1
                    Try
                        ' An exception from Ping, for example for an unknown host name, leaves
                        ' success False, so the host is recorded as ERR.
                        success = My.Computer.Network.Ping(hostname)
                    Catch
                    End Try
                    If success Then Exit For
                Next

                Dim status As String

                If success Then
                    status = "OK"
                Else
                    status = "ERR"
                End If

                ' Append ping status to tblPingedhosts
                If Not IsNothing(cnn1) Then
                    ' CDate and CInt throw when CheckedOutDate, LingerDate or LicHandle cannot be
                    ' converted. The outer Catch then logs the error and stops the remaining rows.
                    MDB_AddTo_tblPingedHosts(cnn1, drv("Server").ToString(), drv("Feature").ToString(), drv("UserName").ToString(), _
                        drv("UserHost").ToString(), CDate(drv("CheckedOutDate")), CDate(drv("LingerDate")), _
                        CInt(drv("LicHandle")), Now(), status)
                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, drv("Server").ToString(), drv("Feature").ToString(), drv("UserName").ToString(), _
                                            drv("UserHost").ToString(), CDate(drv("CheckedOutDate")), CDate(drv("LingerDate")), _
                                            CInt(drv("LicHandle")), Now(), status)

                End If

            Next

            dtDetailedLogTable = Nothing

        Catch ex As Exception
            ' Any failure is logged with its full exception text; rows already stored stay stored.
            ErrLog(Now & " Error in DORRORIA PingHosts: " & ex.ToString)
        End Try
        DebugLog(Now & " DORRORIA PingHosts output ready")


    End Sub

End Class
