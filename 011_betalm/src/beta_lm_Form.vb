' Reads licence-server usage logs incrementally, turns their check-out and check-in records into
' detailed usage rows, and stores them in an Access database or in SQL Server. The Load handler
' reads settings from the registry and the command line, then calls BETALM once in IMPORT mode
' (one log path given on the command line) or in SERVICE mode (a list of logs kept in a registry
' multi-string value), and finally ends the process. BETALM copies each log to a temp file, lets
' beta_lm_LogReader parse it from the stored position, sorts the sessions into finished and
' still-open tables, and writes the new position back to the registry. It then swaps the stored
' open rows and hands the finished rows to AppendToMDB or AppendToSQLServer. The connection fields
' cnn1 and sqlConn are set by BETALM and are also read by PingHosts.
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Public Class beta_lm_Form
    ''' <summary>
    ''' Log path used in IMPORT mode, taken from the third command-line element; it is empty when
    ''' that element is missing.
    ''' </summary>
    Dim sLogFileName As String
    ''' <summary>
    ''' Port text placed before "@" in PortAtServer. It defaults to "5054" or comes from the fourth
    ''' command-line element, but in SERVICE mode each registry entry resets it to "0" before that
    ''' entry's rows are built.
    ''' </summary>
    Dim sPort As String

    ''' <summary>
    ''' Access connection opened by BETALM when the configuration names the file-database
    ''' connection; PingHosts writes through it whenever it is set.
    ''' </summary>
    Dim cnn1 As OleDb.OleDbConnection
    ''' <summary>
    ''' SQL Server connection opened by BETALM for either server connection name; PingHosts uses it
    ''' only when cnn1 is Nothing.
    ''' </summary>
    Dim sqlConn As SqlClient.SqlConnection

    ''' <summary>
    ''' Load never shows the form. It reads settings, runs one BETALM pass chosen by the command
    ''' line, and the End after the outer Try terminates the process whether the pass succeeded or
    ''' failed.
    ''' </summary>
    Private Sub beta_lm_Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ''''''''''''''''''''''''''
            'DebugLog begin
            Try
                ' A registry flag stored as VB True reads back as -1, so only -1 turns debug
                ' logging on and 0 turns it off. A value that cannot be converted leaves bDebugLog
                ' as it was.
                bDebugLog = CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1

            Catch
                'nothing
            End Try

            Dim v As Version = New System.Version(Application.ProductVersion)

            DebugLog(Now() & " GaldaNia.exe file version: " & v.Major & "." & v.Minor & "." & v.Build & "." & v.Revision)

            DebugLog(Now() & " Debug log (Process BETALM) Load start")
            'DebugLog
            ''''''''''''''''''''''''''

            Dim i As Integer

            ' Retrieve the array of processes.
            Try
                Dim processesByName As Process()
                ' Every running process with this name is set to below-normal priority, so the log
                ' parsing competes less with other work; any failure here, such as access being
                ' denied, is ignored.
                processesByName = Process.GetProcessesByName("GaldaNia")

                ' Lower the priority of each selected process.
                For i = 0 To processesByName.Length - 1
                    processesByName(i).PriorityClass = ProcessPriorityClass.BelowNormal
                Next
            Catch
            End Try


            ' Element 0 is the program path itself, so the mode word is element 1, the log path
            ' element 2 and the port element 3. The array always holds at least the program path,
            ' so the If below is entered; when element 1 is missing, reading it throws and the
            ' outer Catch logs the error.
            Dim arguments() As String = Environment.GetCommandLineArgs()

            DebugLog(Now() & " Debug log (Process BETALM) arguments.Length: " & arguments.Length.ToString)

            For Each argument As String In arguments
                DebugLog(Now() & " Debug log (Process BETALM) arguments: " & argument)
            Next

            If arguments.Length > 0 Then
                ' The default of 10 stays when the registry value cannot be converted; the Catch
                ' reads the raw value again only to put it into the error line.
                iInterval = 10
                Try
                    iInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "BETALMinterval", 10))
                Catch ex As Exception
                    ErrLog(Now() & " BETALM Error Interval (" & My.Computer.Registry.GetValue(sRegLoc, "BETALMinterval", 10).ToString & "): " & ex.Message)
                End Try

                'E-mail variables
                EmailFrom = My.Computer.Registry.GetValue(sRegLoc, "EmailFrom", "").ToString
                EmailTo = My.Computer.Registry.GetValue(sRegLoc, "EmailTo", "").ToString
                EmailSubject = My.Computer.Registry.GetValue(sRegLoc, "EmailSubject", "").ToString
                EmailSubjectUrgent = My.Computer.Registry.GetValue(sRegLoc, "EmailSubjectUrgent", "").ToString

                EmailSMTP = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTP", "").ToString
                EmailSMTPUserName = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPUserName", "").ToString
                ' The stored password goes through SimpleCrypt, which moves each character's code
                ' across 128, before it is kept in EmailSMTPPW.
                EmailSMTPPW = SimpleCrypt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPPW", "").ToString)
                If EmailSMTPUserName = "" Then EmailSMTPUserName = "empty" 'registry empty value bug workaround
                If EmailSMTPPW = "" Then EmailSMTPPW = "empty"

                Try
                    ' Each numeric setting follows one pattern: CInt of the registry value, with 0
                    ' when the value is missing. A value that cannot be converted is logged with
                    ' its raw text and reset to 0.
                    EmailSMTPCredentials = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0))
                Catch ex As Exception
                    ErrLog(Now() & " Error EmailSMTPCredentials (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0).ToString & "): " & ex.Message)
                    EmailSMTPCredentials = 0
                End Try

                Try
                    ' The Integer from CInt is assigned to a Boolean, so any non-zero number turns
                    ' SSL on and 0 leaves it off. A value that cannot be converted falls back to
                    ' False without a log line.
                    EmailSSL = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSSL", 0))
                Catch ex As Exception
                    EmailSSL = False
                End Try

                Try
                    iPing = CInt(My.Computer.Registry.GetValue(sRegLoc, "Ping", 0))
                Catch ex As Exception
                    ErrLog(Now() & " Error Ping (" & My.Computer.Registry.GetValue(sRegLoc, "Ping", 0).ToString & "): " & ex.Message)
                    iPing = 0
                End Try

                Try
                    EmailSMTPport = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0))
                Catch ex As Exception
                    ErrLog(Now() & " Error EmailSMTPport (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0).ToString & "): " & ex.Message)
                    EmailSMTPport = 0
                End Try

                Try
                    ' For this and the three interval settings that follow, a failed conversion is
                    ' logged only when the raw value is non-empty text, so an empty registry
                    ' string quietly becomes 0.
                    EmailInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailInterval (" & My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString & "): " & ex.Message)
                    End If
                    EmailInterval = 0
                End Try
                Try
                    EmailIntervalEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalEnabled = 0
                End Try
                Try
                    EmailIntervalUrgent = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalUrgent (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalUrgent = 0
                End Try
                Try
                    EmailIntervalUrgentEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalUrgentEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalUrgentEnabled = 0
                End Try
                ' Commas are turned into semicolons, so a host list may be written with either
                ' separator and ends up semicolon-separated.
                sPingHosts = My.Computer.Registry.GetValue(sRegLoc, "PingHosts", "").ToString.Replace(",", ";")

                sHostIPtimes = My.Computer.Registry.GetValue(sRegLoc, "HostIPtimes", "").ToString.Replace(",", ";")

                Try
                    iHostIPday = CInt(My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0).ToString <> "" Then
                        ErrLog(Now() & " Error HostIPday: " & ex.Message)
                    End If
                    iHostIPday = 0
                End Try

                sHostIPtime = My.Computer.Registry.GetValue(sRegLoc, "HostIPtime", "").ToString.Replace(",", ";")

                ' With fewer than three elements there is no log path. That leaves IMPORT mode
                ' pointing at an empty path, which the File.Exists check in BETALM reports as not
                ' found.
                If arguments.Length > 2 Then
                    sLogFileName = arguments(2)
                Else
                    sLogFileName = ""
                End If

                DebugLog(Now() & " Debug log (Process BETALM) sLogFileName: " & sLogFileName)

                If arguments.Length > 3 Then
                    sPort = arguments(3)
                Else
                    ' The default port applies to IMPORT mode only, since SERVICE mode overwrites
                    ' sPort for each entry.
                    sPort = "5054"
                End If

                DebugLog(Now() & " Debug log (Process BETALM) sPort: " & sPort)

                DebugLog(Now() & " Debug log (Process BETALM) arguments(1): " & arguments(1))
                ' The mode word is compared case-insensitively. Anything other than IMPORT or
                ' SERVICE ends the process at once, before the "Load end" debug line is written.
                If arguments(1).ToUpper = "IMPORT" Then
                    BETALM("IMPORT")
                ElseIf arguments(1).ToUpper = "SERVICE" Then
                    BETALM("SERVICE")
                Else
                    End
                End If

            End If

            DebugLog(Now() & " Debug log (Process BETALM) Load end")

        Catch ex As Exception
            ' Every exception raised in Load ends up here, including the ApplicationException that
            ' BETALM throws when a SQL Server connection test fails. iPing is reset to 0 before
            ' the process ends.
            ErrLog(Now() & " Error Process BETALM: " & ex.Message)

            iPing = 0
        End Try

        End



    End Sub
    ''' <summary>
    ''' Runs one pass. It picks the database from the configuration, reads each log incrementally
    ''' into dtDetailedLogTableAll (finished sessions) and dtDetailedLogTableOpen (still checked
    ''' out), and in SERVICE mode saves each log's new position to the registry. Afterwards it opens
    ''' the database, loads the stored open rows into dtDetailedLogTablePrev, compares them with
    ''' dtDetailedLogTableCurrent, replaces the stored open rows with this scan's, appends
    ''' dtDetailedLogTableAll through the Append routine and closes the connection. An error in one
    ''' log entry is logged and the loop goes on with the next entry.
    ''' </summary>
    Public Sub BETALM(ByVal arg As String)
        ' This is the layout read by the first loop of both Append routines: sorted by
        ' PortAtServer and Feature, with DateTime as the timestamp and AvailableLicences and
        ' UsedLicences as counts.
        Dim dtFeatureUsageAll As New DataTable("FeatureUsage")
        dtFeatureUsageAll.Columns.Add("PortAtServer")
        dtFeatureUsageAll.Columns.Add("Feature")
        dtFeatureUsageAll.Columns.Add("DateTime", Type.GetType("System.DateTime"))
        dtFeatureUsageAll.Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
        dtFeatureUsageAll.Columns.Add("UsedLicences", Type.GetType("System.Int32"))
        dtFeatureUsageAll.Columns.Add("FeatureStatus")

        Dim dtFeatureUsageTmp As New DataTable("FeatureUsage")
        dtFeatureUsageTmp = dtFeatureUsageAll.Clone

        ' Holds finished sessions, plus any previous rows re-added by the comparison further down;
        ' this is the detailed table finally written to the database.
        Dim dtDetailedLogTableAll As New DataTable("DetailedLogTable")
        dtDetailedLogTableAll.Columns.Add("PortAtServer")
        dtDetailedLogTableAll.Columns.Add("Server")
        dtDetailedLogTableAll.Columns.Add("Port")
        dtDetailedLogTableAll.Columns.Add("UserName")
        dtDetailedLogTableAll.Columns.Add("UserHost")
        dtDetailedLogTableAll.Columns.Add("Display")
        dtDetailedLogTableAll.Columns.Add("Feature")
        dtDetailedLogTableAll.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableAll.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableAll.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableAll.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTableAll.Columns.Add("Reserved")
        dtDetailedLogTableAll.Columns.Add("LicenseType")
        dtDetailedLogTableAll.Columns.Add("Licenses")
        dtDetailedLogTableAll.Columns.Add("LicenseSystem")

        ' Working layout: the same columns as the All table plus CheckedOutDateOrg, which the
        ' comparison reads from previous rows. Open, Current and Prev are cloned from it, so they
        ' carry that column too.
        Dim dtDetailedLogTableTmp As New DataTable("DetailedLogTable")
        dtDetailedLogTableTmp.Columns.Add("PortAtServer")
        dtDetailedLogTableTmp.Columns.Add("Server")
        dtDetailedLogTableTmp.Columns.Add("Port")
        dtDetailedLogTableTmp.Columns.Add("UserName")
        dtDetailedLogTableTmp.Columns.Add("UserHost")
        dtDetailedLogTableTmp.Columns.Add("Display")
        dtDetailedLogTableTmp.Columns.Add("Feature")
        dtDetailedLogTableTmp.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableTmp.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableTmp.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTableTmp.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTableTmp.Columns.Add("Reserved")
        dtDetailedLogTableTmp.Columns.Add("LicenseType")
        dtDetailedLogTableTmp.Columns.Add("Licenses")
        dtDetailedLogTableTmp.Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
        dtDetailedLogTableTmp.Columns.Add("LicenseSystem")

        Dim dtDetailedLogTableOpen As New DataTable("DetailedLogTable")
        ' Clone copies the columns but no rows, so each of these tables starts empty; the New
        ' instance created on the declaration line is replaced at once.
        dtDetailedLogTableOpen = dtDetailedLogTableTmp.Clone
        Dim dtDetailedLogTableCurrent As New DataTable("DetailedLogTable")
        dtDetailedLogTableCurrent = dtDetailedLogTableTmp.Clone
        Dim dtDetailedLogTablePrev As New DataTable("DetailedLogTable")
        dtDetailedLogTablePrev = dtDetailedLogTableTmp.Clone

        'Parse arguments
        Dim lmstatError() As String = Nothing
        Dim sBETALMlicenses() As String

        Dim CANCEL As DialogResult

        Dim sMDBpath As String
        Dim sMDBpath2 As String
        Dim sSQLServer As String
        Dim sSQLServer2 As String
        Dim sPortAtServer As String
        Dim iShift As Integer
        Dim lShift_LastRowID As Long
        Dim strShift_LastRowString As String

        Dim sServer As String
        Dim sServerAlias As String
        Dim bIgnore As Boolean
        Dim bReRead As Boolean
        Dim strFullPath As String
        Dim sUserName As String
        Dim sLogPath As String
        Dim dShiftOffset As Double
        Dim tz As String
        Dim sqltran As SqlClient.SqlTransaction

        strShift_LastRowString = ""
        ' A single reader instance is reused for every log entry in the loop.
        Dim logReader As New beta_lm_LogReader

        Dim dFM_OUT As New DataTable
        dFM_OUT.Columns.Add("Feature")
        dFM_OUT.Columns.Add("UserName")
        dFM_OUT.Columns.Add("HostName")
        dFM_OUT.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        Dim dShifts As New DataTable
        dShifts.Columns.Add("Feature")
        dShifts.Columns.Add("UserName")
        dShifts.Columns.Add("HostName")
        dShifts.Columns.Add("Data_Out", Type.GetType("System.DateTime"))
        dShifts.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        Dim DS As DataSet
        Dim DR As DataRow

        ' dtIn is both the input and the output of logReader.fillDataTable. It holds one row per
        ' log with its path, time zone, resume position (LastRowId and LastRowString), size, first
        ' line and processed lines.
        Dim dtIn As New DataTable
        With dtIn
            .Columns.Add("CompleteLog") 'processed log lines (all) for concatenation after Imports
            .Columns.Add("FullPath")
            .Columns.Add("TimeZone")
            .Columns.Add("LastRowId")
            .Columns.Add("LastRowString")
            .Columns.Add("FileSize")
            .Columns.Add("FirstRowString")
        End With

        Dim doc As New XmlDocument
        Dim c As New clsConfigurationSettings
        ' loadConfigDoc fills doc with the configuration. The children of its connectionStrings
        ' node are then searched for the entry whose name matches the default connection name.
        c.loadConfigDoc(doc)
        Dim nodes As XmlNode = doc.SelectSingleNode("configuration/connectionStrings")

        Dim connectionName As String
        Dim connectionString As String
        connectionName = c.ReadDefaultConnectionString
        connectionString = ""
        ' Only these three names are recognised. For any other name none of sMDBpath, sSQLServer
        ' and sSQLServer2 is set, so no database is opened further down.
        If connectionName = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            For Each node As XmlNode In nodes
                If node.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                    sMDBpath = node.Attributes("connectionString").Value
                    sMDBpath = sMDBpath.Substring(sMDBpath.IndexOf(";Data Source=") + 13).Trim(Chr(34))
                    connectionString = sMDBpath
                    Exit For
                End If
            Next
        ElseIf connectionName = "ConnectionStringServer" Then

            For Each node As XmlNode In nodes
                If node.Attributes("name").Value = "ConnectionStringServer" Then
                    ' Two strings are kept. connectionString, without the MultipleActiveResultSets
                    ' setting, is used only for the masked debug line. sSQLServer gets the setting
                    ' appended when it is missing, so one connection can keep several readers open
                    ' at once.
                    sSQLServer = node.Attributes("connectionString").Value
                    'Get connectionString for textlog
                    connectionString = sSQLServer.Replace("MultipleActiveResultSets=True;", "")
                    If Not sSQLServer.Contains("MultipleActiveResultSets") Then
                        sSQLServer &= "MultipleActiveResultSets=True;"
                    End If

                    'Test connection
                    Try
                        ' A test connection is opened so that an unreachable server fails before
                        ' any log is read. The ApplicationException is not caught inside BETALM
                        ' and ends the run through Load's Catch.
                        Using connection As New SqlClient.SqlConnection(sSQLServer)
                            connection.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try

                End If
            Next

        ElseIf connectionName = "Connectionstring" Then

            For Each node As XmlNode In nodes
                If node.Attributes("name").Value = "Connectionstring" Then
                    sSQLServer2 = node.Attributes("connectionString").Value
                    'Get connectionString for textlog
                    connectionString = sSQLServer2.Replace("MultipleActiveResultSets=True;", "")
                    If Not sSQLServer2.Contains("MultipleActiveResultSets") Then
                        sSQLServer2 &= "MultipleActiveResultSets=True;"
                    End If

                    'Test connection
                    Try
                        Using connection As New SqlClient.SqlConnection(sSQLServer2)
                            connection.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try

                End If
            Next

        End If

        ' The regex hides password values before logging. "Server=s;Password=abc;" is logged as
        ' "Server=s;Password=*****;", and the match is case-insensitive and also covers Pwd.
        DebugLog(Now() & " Debug log (Process BETALM) database: " & Regex.Replace(connectionString, "(Password|Pwd)\s*=[^;]*", "$1=*****", RegexOptions.IgnoreCase))

        Dim myCommand As New SqlClient.SqlCommand
        ' theTime is captured once and passed to the Append routine as its starting timestamp.
        Dim theTime As DateTime = Now

        DebugLog(Now() & " BETALM arg: " & arg)
        Try
            ' sl starts at 1, so IMPORT mode runs the loop exactly once; in SERVICE mode it
            ' becomes the number of registry entries.
            Dim sl As Integer = 1
            If arg = "SERVICE" Then
                ' A missing registry value gives Nothing, and then the loop below is skipped for
                ' SERVICE mode.
                sBETALMlicenses = CType(My.Computer.Registry.GetValue(sRegLoc, "BETALMlicenses", Nothing), String())

                If Not (sBETALMlicenses Is Nothing) Then
                    sl = sBETALMlicenses.Length
                    DebugLog(Now() & " BETALMlicenses sl: " & sl.ToString)
                End If
            End If

            ' And binds tighter than OrElse, so this reads: IMPORT, or else SERVICE with a
            ' non-Nothing list that has at least one entry.
            If arg = "IMPORT" OrElse arg = "SERVICE" And Not (sBETALMlicenses Is Nothing) And sl > 0 Then
                For i As Integer = 0 To sl - 1
                    Try
                        Dim aSplit() As String

                        If arg = "SERVICE" Then

                            ' Each entry has seven tab-separated fields: server, alias, user name,
                            ' log path, ignore flag, last row id and last row string. A shorter
                            ' entry is logged; indexing the missing field then throws, and the
                            ' Catch at the end of the loop body skips the entry without rewriting
                            ' it.
                            aSplit = sBETALMlicenses(i).Split(Chr(9))

                            If aSplit.Length <> 7 Then
                                ErrLog(Now() & " Error in  BETALM: Problem with registry key BETALMlicenses, i=" & i & ", aSplit.Lenght=" & aSplit.Length)
                            End If

                            sServer = aSplit(0).Trim
                            ' In SERVICE mode the port is always "0", so PortAtServer becomes "0@"
                            ' followed by the alias.
                            sPort = "0"

                            sServerAlias = aSplit(1).Trim
                            sUserName = aSplit(2).Trim 'used debug
                            sLogPath = aSplit(3)
                            ' Only the text TRUE, in any case, marks the entry as ignored; any
                            ' other text lets its log be read.
                            If aSplit(4).ToUpper = "TRUE" Then
                                bIgnore = True
                            Else
                                bIgnore = False
                            End If
                            ' A non-numeric row id becomes 0, which sets bReRead below and makes
                            ' the reader start from the top of the log.
                            If IsNumeric(aSplit(5)) Then
                                lShift_LastRowID = CLng(aSplit(5))
                            Else
                                lShift_LastRowID = 0
                            End If
                            strShift_LastRowString = aSplit(6)

                            DebugLog(Now() & " Debug log (Process BETALM) BETALM_Server=" & sServer)
                            DebugLog(Now() & " Debug log (Process BETALM) BETALM_Server_Alias=" & sServerAlias)
                            DebugLog(Now() & " Debug log (Process BETALM) BETALM_FullPath=" & sLogPath)
                            DebugLog(Now() & " Debug log (Process BETALM) bBETALM_ignore=" & bIgnore.ToString)
                            DebugLog(Now() & " Debug log (Process BETALM) BETALM_LastRowID=" & lShift_LastRowID)
                            DebugLog(Now() & " Debug log (Process BETALM) strBETALM_LastRowString=" & strShift_LastRowString)


                        Else 'in case of import
                            ' IMPORT mode always reads the command-line file from its start, under
                            ' the fixed server name beta_lm.
                            lShift_LastRowID = 0
                            bIgnore = False
                            sLogPath = sLogFileName
                            sServer = "beta_lm"
                            sServerAlias = ""
                            sUserName = ""
                        End If

                        ' An empty alias falls back to the server name. In SERVICE mode this
                        ' filled-in alias is also what gets written back into the registry entry.
                        If sServerAlias = "" Then
                            sServerAlias = sServer
                        End If

                        ' Row id 0 is the marker for a full re-read; any other value lets the
                        ' reader resume after that row.
                        If lShift_LastRowID = 0 Then
                            bReRead = True
                        Else
                            bReRead = False
                        End If

                        ' Ignored entries and missing files keep the position fields as read, so
                        ' their registry entry is rewritten unchanged further down.
                        If bIgnore = False Then
                            If System.IO.File.Exists(sLogPath) Then
                                Dim tempPath As String = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                                Dim bTempCopy As Boolean

                                ' An empty string compares equal to Nothing in VB, so an empty
                                ' registry value selects the system temp folder. Otherwise
                                ' environment variables are expanded, the path is made absolute,
                                ' and the trailing backslashes are trimmed and one is added back,
                                ' so "%TEMP%\logs\\" ends in a single "\logs\".
                                If tempPath = Nothing Then
                                    tempPath = System.IO.Path.GetTempPath
                                Else
                                    tempPath = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd("\"c) & "\"
                                End If

                                ' The file name is fixed, so every entry overwrites the same temp
                                ' copy; entries are processed one after another.
                                tempPath &= "beta_lm_data.log"

                                'try to delete the file first in case the attributes Readonly or hidden is set
                                Try
                                    If File.Exists(tempPath) Then
                                        System.IO.File.SetAttributes(tempPath, IO.FileAttributes.Normal)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (Process BETALM) SetAttributes error: " & ex.Message)
                                End Try

                                Try
                                    'Go for delete
                                    If File.Exists(tempPath) Then
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (Process BETALM) DeleteFile error: " & ex.Message)
                                End Try

                                Try
                                    ' The log is parsed from a copy rather than the live file. A
                                    ' failed copy is logged but does not stop the entry.
                                    My.Computer.FileSystem.CopyFile(sLogPath, tempPath, True)
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (Process BETALM) CopyFile error: " & ex.Message)
                                    ErrLog(Now() & " Error in ProcessBETALM_ CopyFile error: " & ex.Message)
                                End Try

                                Try
                                    If File.Exists(tempPath) Then
                                        ' The attributes are reset again after copying, so the
                                        ' copy can be deleted after parsing even if the source log
                                        ' was read-only or hidden.
                                        System.IO.File.SetAttributes(tempPath, IO.FileAttributes.Normal)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (Process BETALM) SetAttributes error: " & ex.Message)
                                End Try

                                ' Without a copy the original log is read directly, and bTempCopy
                                ' stays False, so the cleanup below never deletes the source log.
                                If System.IO.File.Exists(tempPath) = False Then
                                    tempPath = sLogPath
                                    bTempCopy = False
                                Else
                                    bTempCopy = True
                                End If

                                DebugLog(Now() & " Debug log (Process BETALM) tempPath=" & tempPath)

                                ' The reader returns the new position in its Output3 table; it
                                ' is read back below and written to the registry, and the next
                                ' service run resumes from it. dtIn holds this entry only.
                                dtIn.Clear()
                                dtIn = logReader.fillDataTable(bReRead, tempPath, 0, lShift_LastRowID, strShift_LastRowString, 0, "", dtIn)

                                ' The reader can return this exact LastRowString as a signal that
                                ' the file has to be read again. The position is then reset and
                                ' fillDataTable runs a second time from the start.
                                If strShift_LastRowString = "FENROTOR World Re-read this log" Then
                                    DebugLog(Now() & " Debug log (Process BETALM) FENROTOR World Re-read this log")
                                    bReRead = True
                                    lShift_LastRowID = 0
                                    strShift_LastRowString = ""

                                    dtIn = logReader.fillDataTable(bReRead, tempPath, 0, lShift_LastRowID, strShift_LastRowString, 0, "", dtIn)

                                End If

                                'Get NewData
                                DS = Nothing

                                ' The first table of the returned DataSet holds one row per
                                ' session: an fAction object in column 0, plus In, Out and
                                ' Licenses columns used below.
                                DS = logReader.RunLogReader(dtIn)
                                ' The new position is taken from the Output3 row at the index of
                                ' the last dtIn row. With dtIn empty the index is -1, which throws
                                ' and skips the rest of this entry.
                                If DS.Tables.Contains("Output3") Then DR = DS.Tables("Output3").Rows(dtIn.Rows.Count - 1) : lShift_LastRowID = DR("LastRowId") : strShift_LastRowString = DR("LastRowString")

                                If Not DS Is Nothing Then
                                    If DS.Tables.Count > 0 Then

                                        If Not DS.Tables(0) Is Nothing Then
                                            DebugLog(Now() & " Debug log (Process BETALM) Row Count2=" & DS.Tables(0).Rows.Count)
                                            For Each DR In DS.Tables(0).Rows

                                                Dim sUsername_D As String
                                                Dim sHostname_D As String
                                                Dim sFeature_F As String
                                                ' GetProperties is given the three variables, which
                                                ' are then used as the user name, host and feature
                                                ' of the new row.
                                                CType(DR.Item(0), fAction).mUser.GetProperties(sUsername_D, sHostname_D, sFeature_F)

                                                ' Rows with both In and Out are complete sessions
                                                ' and go to the All table. Rows with Out but no In
                                                ' are still checked out and go to the Open table.
                                                ' Rows without Out are dropped.
                                                If Not IsDBNull(DR.Item("In")) And Not IsDBNull(DR.Item("Out")) Then
                                                    Dim newRow_A As DataRow
                                                    newRow_A = dtDetailedLogTableAll.NewRow()
                                                    ' PortAtServer is port, "@" and alias: SERVICE mode
                                                    ' gives "0@alias", and IMPORT mode with no port
                                                    ' argument gives "5054@beta_lm".
                                                    newRow_A.Item("PortAtServer") = sPort & "@" & sServerAlias
                                                    newRow_A.Item("Port") = sPort
                                                    newRow_A.Item("Server") = sServerAlias
                                                    newRow_A.Item("Feature") = sFeature_F
                                                    ' SnapShotDate takes the In time and CheckedOutDate
                                                    ' the Out time. Formatting to minutes and parsing
                                                    ' back drops the seconds, so 14:37:52 becomes
                                                    ' 14:37:00.
                                                    newRow_A.Item("SnapShotDate") = CDate(Format(DR.Item("In"), "yyyy-MM-dd HH:mm"))
                                                    newRow_A.Item("UserName") = sUsername_D
                                                    newRow_A.Item("UserHost") = sHostname_D
                                                    newRow_A.Item("Display") = ""
                                                    newRow_A.Item("CheckedOutDate") = CDate(Format(DR.Item("Out"), "yyyy-MM-dd HH:mm"))
                                                    newRow_A.Item("LicHandle") = 0
                                                    newRow_A.Item("Licenses") = CInt(DR.Item("Licenses"))
                                                    newRow_A.Item("LicenseSystem") = "BETALM"
                                                    dtDetailedLogTableAll.Rows.Add(newRow_A)
                                                ElseIf IsDBNull(DR.Item("In")) And Not IsDBNull(DR.Item("Out")) Then
                                                    Dim newRow_A As DataRow
                                                    ' Open rows get only CheckedOutDate from the Out
                                                    ' time; SnapShotDate, LingerDate and
                                                    ' CheckedOutDateOrg stay DBNull.
                                                    newRow_A = dtDetailedLogTableOpen.NewRow()
                                                    newRow_A.Item("PortAtServer") = sPort & "@" & sServerAlias
                                                    newRow_A.Item("Port") = sPort
                                                    newRow_A.Item("Server") = sServerAlias
                                                    newRow_A.Item("Feature") = sFeature_F
                                                    newRow_A.Item("CheckedOutDate") = CDate(Format(DR.Item("Out"), "yyyy-MM-dd HH:mm"))
                                                    newRow_A.Item("UserName") = sUsername_D
                                                    newRow_A.Item("UserHost") = sHostname_D
                                                    newRow_A.Item("Display") = ""
                                                    newRow_A.Item("LicHandle") = 0
                                                    newRow_A.Item("Licenses") = CInt(DR.Item("Licenses"))
                                                    newRow_A.Item("LicenseSystem") = "BETALM"
                                                    dtDetailedLogTableOpen.Rows.Add(newRow_A)

                                                End If

                                            Next
                                        End If
                                    End If
                                End If

                                Dim dTimeStamp As DateTime = Now

                                Try
                                    'Go for delete
                                    If bTempCopy Then
                                        ' Only the temp copy is deleted. A failure is ignored,
                                        ' because the next entry clears and overwrites the same
                                        ' file before copying.
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    End If
                                Catch ex As Exception
                                End Try

                                Try
                                    DebugLog(Now() & " Debug log (Process BETALM) dtDetailedLogTablePrev.Rows.Count: " & dtDetailedLogTableTmp.Rows.Count.ToString)
                                Catch
                                End Try

                            Else
                                DebugLog(Now() & " Error in Process BETALM: file not found: " & sLogPath)
                                ErrLog(Now() & " Error in Process BETALM: file not found: " & sLogPath)
                            End If

                        End If

                        'Get the last rowID and write it to the registry, so LMUTIL can continue next time there is new data
                        If arg = "SERVICE" Then
                            ' The entry is rebuilt with the same seven fields, keeping the ignore
                            ' flag as its original text; only the alias fallback and the two
                            ' position fields can differ. The whole array is written after each
                            ' entry, so entries already processed keep their new position if a
                            ' later entry fails.
                            sBETALMlicenses(i) = sServer & vbTab & sServerAlias & vbTab & sUserName & vbTab & sLogPath & vbTab & aSplit(4) & vbTab & lShift_LastRowID.ToString & vbTab & strShift_LastRowString
                            Registry.SetValue(sRegLoc, "BETALMlicenses", sBETALMlicenses)
                        End If

                    Catch ex As Exception
                        DebugLog(Now() & " Error in Process BETALM inner2 (i=" & i.ToString & "): " & ex.Message)
                        ErrLog(Now() & " Error in Process BETALM inner2 (i=" & i.ToString & "): " & ex.Message)
                    End Try

                Next
            End If

        Catch ex As Exception
            DebugLog(Now() & " Error in Process BETALM inner: " & ex.Message)
            ErrLog(Now() & " Error in Process BETALM inner: " & ex.Message)
        End Try


        'Get current log from database
        '------------------------
        If sMDBpath <> String.Empty Then
            ' An unset String compares equal to String.Empty in VB, so the first of sMDBpath,
            ' sSQLServer and sSQLServer2 that was filled decides the database. Every step below
            ' uses the same order.
            cnn1 = MDB_OpenDB(sMDBpath)
            Dim cmdMDB As New OleDb.OleDbCommand
            cmdMDB.Connection = cnn1
        Else
            If sSQLServer <> String.Empty Then
                sqlConn = SQLServer_OpenDB(sSQLServer)
            ElseIf sSQLServer2 <> String.Empty Then
                sqlConn = SQLServer_OpenDB(sSQLServer2)
            End If
            myCommand.Connection = sqlConn
        End If

        DebugLog(Now() & " BETALM AppendTo DB 2a")
        Try
            ' Both tables were created at the start of BETALM, so only the connection choice
            ' decides which call runs. When the load fails, Prev keeps its empty clone and the
            ' comparison below finds nothing.
            If sMDBpath <> String.Empty And (dtDetailedLogTableAll IsNot Nothing Or dtFeatureUsageAll IsNot Nothing) Then
                dtDetailedLogTablePrev = MDBGetLogTablePrev(cnn1)
            ElseIf sSQLServer <> String.Empty And (dtDetailedLogTableAll IsNot Nothing Or dtFeatureUsageAll IsNot Nothing) Then
                dtDetailedLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            ElseIf sSQLServer2 <> String.Empty And (dtDetailedLogTableAll IsNot Nothing Or dtFeatureUsageAll IsNot Nothing) Then
                dtDetailedLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM GetLogTablePrev: " & ex.ToString)
        End Try
        DebugLog(Now() & " BETALM AppendTo DB 2b")

        'Look for rows in dtDetailedLogTablePrev (previous scan) which correspond to a row in dtDetailedLogTableCurrent (current scan)
        'with another check-out time: add them to the All dtable with the current scan time
        Try
            ' Each previous row is matched against the current rows on Server, Feature, UserName,
            ' UserHost and LicHandle, all compared as text, and only the first match counts. When
            ' the stored CheckedOutDateOrg equals the current CheckedOutDate the pair is skipped.
            ' Otherwise the previous row is copied into the All table with the current row's
            ' SnapShotDate.
            For irow_p As Integer = 0 To dtDetailedLogTablePrev.Rows.Count - 1
                For irow_c As Integer = 0 To dtDetailedLogTableCurrent.Rows.Count - 1
                    ' Current rows without a Server value are never matched.
                    If IsDBNull(dtDetailedLogTableCurrent.Rows(irow_c).Item("Server")) = False Then
                        If dtDetailedLogTablePrev.Rows(irow_p).Item("Server").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("Server").ToString And
                            dtDetailedLogTablePrev.Rows(irow_p).Item("Feature").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("Feature").ToString And
                            dtDetailedLogTablePrev.Rows(irow_p).Item("UserName").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("UserName").ToString And
                            dtDetailedLogTablePrev.Rows(irow_p).Item("UserHost").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("UserHost").ToString And
                            dtDetailedLogTablePrev.Rows(irow_p).Item("LicHandle").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("LicHandle").ToString Then

                            If dtDetailedLogTablePrev.Rows(irow_p).Item("CheckedOutDateOrg").ToString = dtDetailedLogTableCurrent.Rows(irow_c).Item("CheckedOutDate").ToString Then
                                'There already is a record with Checked out: yyyymmdd HH:mm so dtDetailedLogTablePrev.Rows(irow_p) has already been added to the it. So nothing to do here.
                                Exit For
                            Else
                                'this is a record without a Checked out time. So continue.
                            End If


                            ' The copy keeps the previous row's identity, dates and licence count,
                            ' but LicenseType and Display are written as empty text.
                            Dim newRow_A As DataRow
                            newRow_A = dtDetailedLogTableAll.NewRow()

                            newRow_A.Item("PortAtServer") = dtDetailedLogTablePrev.Rows(irow_p).Item("PortAtServer")
                            newRow_A.Item("Port") = dtDetailedLogTablePrev.Rows(irow_p).Item("Port")
                            newRow_A.Item("Server") = dtDetailedLogTablePrev.Rows(irow_p).Item("Server")
                            newRow_A.Item("Feature") = dtDetailedLogTablePrev.Rows(irow_p).Item("Feature")
                            newRow_A.Item("SnapShotDate") = dtDetailedLogTableCurrent.Rows(irow_c).Item("SnapShotDate")
                            newRow_A.Item("UserName") = dtDetailedLogTablePrev.Rows(irow_p).Item("UserName")
                            newRow_A.Item("UserHost") = dtDetailedLogTablePrev.Rows(irow_p).Item("UserHost")
                            newRow_A.Item("Display") = ""
                            newRow_A.Item("CheckedOutDate") = dtDetailedLogTablePrev.Rows(irow_p).Item("CheckedOutDate")
                            newRow_A.Item("LingerDate") = dtDetailedLogTablePrev.Rows(irow_p).Item("LingerDate")
                            newRow_A.Item("LicHandle") = dtDetailedLogTablePrev.Rows(irow_p).Item("LicHandle")
                            newRow_A.Item("LicenseType") = ""
                            newRow_A.Item("Licenses") = dtDetailedLogTablePrev.Rows(irow_p).Item("Licenses")
                            newRow_A.Item("LicenseSystem") = dtDetailedLogTablePrev.Rows(irow_p).Item("LicenseSystem")
                            dtDetailedLogTableAll.Rows.Add(newRow_A)

                            Exit For
                        End If
                    End If
                Next
            Next
            Try
                DebugLog(Now() & " BETALM Debug log (Process BETALM) dtDetailedLogTable.Rows.Count: " & dtDetailedLogTableAll.Rows.Count.ToString)
            Catch
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM: comp " & ex.ToString)
        End Try
        DebugLog(Now() & " BETALM AppendTo DB 2c")

        'Store current log in database for the next time
        '--------------------------------
        'store self-filtered log table in database for the next time
        Try
            ' Rows still checked out are stored so that the next run can compare against them; SQL
            ' Server receives the transaction variable sqltran as it stands.
            If Not (dtDetailedLogTableOpen Is Nothing) AndAlso dtDetailedLogTableOpen.Rows.Count > 0 Then
                DebugLog(Now() & " BETALM PutLogTablePrev append count: " & dtDetailedLogTableOpen.Rows.Count.ToString)
                If sMDBpath <> String.Empty Then
                    MDBPutLogTablePrev(cnn1, dtDetailedLogTableOpen)
                ElseIf sSQLServer <> String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, sqltran, dtDetailedLogTableOpen)
                ElseIf sSQLServer2 <> String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, sqltran, dtDetailedLogTableOpen)
                End If
            Else
                ' With nothing to keep, the stored BETALM rows of the previous scan are cleared.
                ' Otherwise the next run would compare against stale rows.
                If sMDBpath <> String.Empty Then
                    MDBClearLogTablePrev(cnn1, "BETALM")
                ElseIf sSQLServer <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "BETALM")
                ElseIf sSQLServer2 <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "BETALM")
                End If
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM PutLogTablePrev: " & ex.ToString)
        End Try
        DebugLog(Now() & " BETALM PutLogTablePrev ready")

        ' The counts are logged only when the tables have rows.
        If Not (dtDetailedLogTableAll Is Nothing) AndAlso dtDetailedLogTableAll.Rows.Count > 0 Then
            DebugLog(Now() & " BETALM dtDetailedLogTable count: " & dtDetailedLogTableAll.Rows.Count.ToString)
        End If
        If Not (dtFeatureUsageAll Is Nothing) AndAlso dtFeatureUsageAll.Rows.Count > 0 Then
            DebugLog(Now() & " BETALM dtFeatureUsage count: " & dtFeatureUsageAll.Rows.Count.ToString)
        End If


        'Store LMUTIL log in database
        '------------------------
        'store tables in database
        Try

            If sMDBpath <> String.Empty Then
                ' dtDetailedLogTableAll is passed for both detailed-table parameters, so inside
                ' the Append routine the user-count view and the write loop read the same rows.
                AppendToMDB(cnn1, theTime, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsageAll)
            ElseIf sSQLServer <> String.Empty Then
                AppendToSQLServer(sqlConn, theTime, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsageAll)
            ElseIf sSQLServer2 <> String.Empty Then
                AppendToSQLServer(sqlConn, theTime, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsageAll)
            End If

        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM AppendTo1: " & ex.ToString)

        End Try

        'Close DB connections

        If sMDBpath <> String.Empty Then
            ' The connection is closed using the same choice order that opened it.
            MDB_CloseDB(cnn1)
        ElseIf sSQLServer <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        ElseIf sSQLServer2 <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        End If


        dtFeatureUsageAll = Nothing
        dtDetailedLogTableAll = Nothing
        lmstatError = Nothing
    End Sub
    ''' <summary>
    ''' Writes one scan to the Access database in two steps. First, one summary row per feature from
    ''' dtFeatureUsage goes through MDB_AddToLog. Then each row of dtDetailedLogTableTmp goes
    ''' through MDB_AddDetailedUserLog inside one OleDb transaction. dtDetailedLogTableAll serves
    ''' only to count users per feature. Errors are logged rather than thrown, so the caller
    ''' continues and closes the connection.
    ''' </summary>
    Private Sub AppendToMDB(ByVal cnn1 As OleDb.OleDbConnection, ByVal dTimeStamp As DateTime, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        Dim eTransaction As OleDb.OleDbTransaction
        Dim cv As DataRowView
        Dim rv As DataRowView
        Dim iNumberOfUsers As Integer

        Try
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            ' Sorting groups the summary rows by server and then feature, so they are written in
            ' that order.
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTable As New DataView(dtDetailedLogTableAll)

            For Each rv In dvFeatureUsage
                ' Rows with an empty feature name are not written.
                If rv("Feature").ToString <> "" Then
                    iNumberOfUsers = 0
                    ' Users are counted only for top-level features (no " @ " in the name) that
                    ' have an available-licence count. A row counts when it has the same
                    ' PortAtServer, its feature is either the name itself or the name followed by
                    ' " @ " and more, and its LingerDate is a date. For example, feature CAD
                    ' counts rows CAD and "CAD @ x" but not CADX.
                    If InStr(rv("Feature").ToString, " @ ") = 0 And rv("AvailableLicences").ToString <> "" Then
                        ' Single quotes in the feature are doubled as RowFilter syntax requires,
                        ' and "*" is the LIKE wildcard for the " @ " variants.
                        dvDetailedLogTable.RowFilter = "PortAtServer LIKE '" & rv("PortAtServer").ToString & "' AND (Feature LIKE '" & rv("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & rv("Feature").ToString.Replace("'", "''") & " @ *')"
                        For Each cv In dvDetailedLogTable
                            If IsDate(cv("LingerDate")) Then
                                iNumberOfUsers += 1
                            End If
                        Next
                    End If

                    ' "27000@srvA,srvB" gives "srvA". A value without "@" gives a one-element
                    ' Split result, so index 1 throws and the outer Catch stops the remaining
                    ' rows.
                    Dim strPortAtServer As String = rv("PortAtServer").ToString.Split("@")(1) 'remove the port number at the beginning
                    strPortAtServer = strPortAtServer.Split(",")(0) 'use only the first server in the failover definition 

                    'Use timestamp of straightly the first record, or the latest record? 
                    dTimeStamp = CType(rv("DateTime"), DateTime)

                    ' Rows without an available-licence count are written with 0 available and 0
                    ' users.
                    If rv("AvailableLicences").ToString <> "" Then
                        MDB_AddToLog(cnn1, strPortAtServer, dTimeStamp, rv("Feature").ToString, CInt(rv("AvailableLicences")), CInt(rv("UsedLicences")), iNumberOfUsers)
                    Else
                        MDB_AddToLog(cnn1, strPortAtServer, dTimeStamp, rv("Feature").ToString, 0, CInt(rv("UsedLicences")), 0)
                    End If
                End If
            Next

            ' Feature-usage rows above are written outside this transaction. A failure in the
            ' detailed loop rolls back only the detailed rows.
            eTransaction = cnn1.BeginTransaction
            Try
                For Each cv In dvDetailedLogTableTmp
                    ' A missing licence count is set to 0 in the row itself, so the CInt in the
                    ' write below succeeds.
                    If IsDBNull(cv("Licenses")) Or cv("Licenses").ToString = "" Then
                        cv("Licenses") = 0
                    End If

                    ' Only BETALM rows move dTimeStamp; this routine always writes SnapShotDate
                    ' itself.
                    If cv("LicenseSystem").ToString = "BETALM" Then
                        dTimeStamp = CType(cv("SnapShotDate"), DateTime)
                    End If

                    ' Rows with any Reserved text are not written at all.
                    If cv("Reserved").ToString = "" Then 'then skip components
                        ' An empty LingerDate is replaced by the fixed DateTime built in the call,
                        ' because the helper takes a DateTime rather than DBNull.
                        If cv("LingerDate").ToString = "" Then
                            MDB_AddDetailedUserLog(cnn1, eTransaction, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CType(cv("SnapShotDate"), DateTime), New DateTime(1970, 1, 1, 0, 0, 0), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")))
                        Else
                            MDB_AddDetailedUserLog(cnn1, eTransaction, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CType(cv("SnapShotDate"), DateTime), CType(cv("LingerDate"), DateTime), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")))
                        End If
                    End If
                Next
                eTransaction.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in BETALM AppendToMDB Rollback: " & ex.ToString)
                ' Rolling back discards only the detailed rows written in this loop; the error is
                ' logged first.
                eTransaction.Rollback()
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM AppendToMDB: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Works like AppendToMDB, with four differences. It does not skip empty feature names. All
    ''' detailed writes share one SqlCommand bound to a ReadUncommitted transaction. Four lookup
    ''' tables are probed first and their emptiness is passed to every write. Rows of other licence
    ''' systems get dTimeStamp instead of their own SnapShotDate.
    ''' </summary>
    Private Sub AppendToSQLServer(ByVal sqlConn As SqlClient.SqlConnection, ByVal dTimeStamp As DateTime, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        Dim sqlTran As SqlClient.SqlTransaction
        Dim cv As DataRowView
        Dim rv As DataRowView
        Dim iNumberOfUsers As Integer
        Dim bSQLServer_UserDetailsEmpty As Boolean
        Dim bSQLServer_HostDetailsEmpty As Boolean
        Dim bSQLServer_AppNameEmpty As Boolean
        Dim bSQLServer_ServerNamesEmpty As Boolean
        Dim sqlCmd As SqlClient.SqlCommand
        Try
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTable As New DataView(dtDetailedLogTableAll)

            For Each rv In dvFeatureUsage
                iNumberOfUsers = 0
                If InStr(rv("Feature").ToString, " @ ") = 0 And rv("AvailableLicences").ToString <> "" Then
                    ' Same user count as in AppendToMDB: matching PortAtServer, the feature itself
                    ' or its " @ " variants, and a LingerDate that is a date.
                    dvDetailedLogTable.RowFilter = "PortAtServer LIKE '" & rv("PortAtServer").ToString & "' AND (Feature LIKE '" & rv("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & rv("Feature").ToString.Replace("'", "''") & " @ *')"
                    For Each cv In dvDetailedLogTable
                        If IsDate(cv("LingerDate")) Then
                            iNumberOfUsers += 1
                        End If
                    Next
                End If

                ' "27000@srvA,srvB" gives "srvA"; a value without "@" throws at index 1 and ends
                ' the method through the outer Catch.
                Dim strPortAtServer As String = rv("PortAtServer").ToString.Split("@")(1) 'remove the port number at the beginning
                strPortAtServer = strPortAtServer.Split(",")(0) 'use only the first server in the failover definition 

                'Use timestamp of straightly the first record, or the latest record? 
                dTimeStamp = CType(rv("DateTime"), DateTime)


                If rv("AvailableLicences").ToString <> "" Then
                    SQLServer_AddToLog(sqlConn, strPortAtServer, dTimeStamp, rv("Feature").ToString, CInt(rv("AvailableLicences")), CInt(rv("UsedLicences")), iNumberOfUsers)
                Else
                    SQLServer_AddToLog(sqlConn, strPortAtServer, dTimeStamp, rv("Feature").ToString, 0, CInt(rv("UsedLicences")), 0)
                End If
            Next

            sqlCmd = New SqlClient.SqlCommand
            ' The probes and all detailed inserts run through sqlCmd, which is tied to this
            ' transaction, so Commit or Rollback covers them together. The summary rows written
            ' above are outside it.
            sqlTran = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.Transaction = sqlTran
            sqlCmd.Connection = sqlConn
            Try

                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                ' ExecuteScalar returns Nothing when the query finds no row, so each flag is True
                ' exactly when its table is empty.
                bSQLServer_UserDetailsEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                bSQLServer_HostDetailsEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
                bSQLServer_AppNameEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                bSQLServer_ServerNamesEmpty = sqlCmd.ExecuteScalar Is Nothing

                For Each cv In dvDetailedLogTableTmp
                    ' A missing licence count is set to 0 in the row, so the CInt in the calls
                    ' below succeeds.
                    If IsDBNull(cv("Licenses")) Or cv("Licenses").ToString = "" Then
                        cv("Licenses") = 0
                    End If

                    ' dTimeStamp carries over between rows. For a non-BETALM row it holds the
                    ' SnapShotDate of the last BETALM row seen; before any such row, the DateTime
                    ' of the last summary row; with no summary rows either, the time passed in.
                    If cv("LicenseSystem").ToString = "BETALM" Then
                        dTimeStamp = CType(cv("SnapShotDate"), DateTime)
                    End If

                    ' Rows with any Reserved text are skipped; rows without a LingerDate get the
                    ' fixed DateTime in its place.
                    If cv("Reserved").ToString = "" Then 'then skip components
                        If cv("LingerDate").ToString = "" Then
                            If cv("LicenseSystem").ToString = "BETALM" Then
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CType(cv("SnapShotDate"), DateTime), New DateTime(1970, 1, 1, 0, 0, 0), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")), bSQLServer_UserDetailsEmpty, bSQLServer_HostDetailsEmpty, bSQLServer_AppNameEmpty, bSQLServer_ServerNamesEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, dTimeStamp, New DateTime(1970, 1, 1, 0, 0, 0), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")), bSQLServer_UserDetailsEmpty, bSQLServer_HostDetailsEmpty, bSQLServer_AppNameEmpty, bSQLServer_ServerNamesEmpty)
                            End If
                        Else
                            If cv("LicenseSystem").ToString = "BETALM" Then

                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CType(cv("SnapShotDate"), DateTime), CType(cv("LingerDate"), DateTime), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")), bSQLServer_UserDetailsEmpty, bSQLServer_HostDetailsEmpty, bSQLServer_AppNameEmpty, bSQLServer_ServerNamesEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, dTimeStamp, CType(cv("LingerDate"), DateTime), CType(cv("CheckedOutDate"), DateTime), cv("LicHandle").ToString, CInt(cv("Licenses")), bSQLServer_UserDetailsEmpty, bSQLServer_HostDetailsEmpty, bSQLServer_AppNameEmpty, bSQLServer_ServerNamesEmpty)
                            End If
                        End If
                    End If

                Next
                sqlTran.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in BETALM AppendToSQLServer Rollback: " & ex.ToString)
                ' Rolling back removes every detailed row of this call; the summary rows stay.
                sqlTran.Rollback()
            End Try


        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM AppendToSQLServer: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Text with each character's ANSI code moved across 128: codes below 128 gain 128 and
    ''' codes above 128 lose 128, so "A" (65) becomes Chr(193). Running the result through again
    ''' restores such characters. The Mid statement edits the local copy of Text, so the caller's
    ''' string is not changed.
    ''' </summary>
    Private Function SimpleCrypt(ByVal Text As String) As String
        Dim Result As String = ""
        Dim I As Integer
        For I = 1 To Len(Text)
            If Asc(Mid(Text, I, 1)) < 128 Then
                Result = CStr(Asc(Mid(Text, I, 1)) + 128)
            ElseIf Asc(Mid(Text, I, 1)) > 128 Then
                Result = CStr(Asc(Mid(Text, I, 1)) - 128)
            End If
            Mid(Text, I, 1) = Chr(CInt(Result))
        Next I
        Return Text
    End Function
    ''' <summary>
    ''' Resolves host through DNS and returns the first address of family InterNetwork (IPv4) as
    ''' text. It returns "" when there is none or on a SocketException; other exception types reach
    ''' the caller.
    ''' </summary>
    Public Function GetIPv4(ByVal host As String) As String
        Try
            Dim hostadd As System.Net.IPAddress
            For Each hostadd In System.Net.Dns.GetHostEntry(host).AddressList
                If hostadd.AddressFamily.ToString() = "InterNetwork" Then
                    Return hostadd.ToString
                End If
            Next
        Catch ex As System.Net.Sockets.SocketException
            Return ""
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Same lookup as GetIPv4 but for the InterNetworkV6 family; here any exception gives "".
    ''' </summary>
    Public Function GetIPv6(ByVal host As String) As String
        Try
            Dim hostadd As System.Net.IPAddress

            For Each hostadd In System.Net.Dns.GetHostEntry(host).AddressList
                If hostadd.AddressFamily.ToString() = "InterNetworkV6" Then
                    Return hostadd.ToString
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' For every row that has a LingerDate, pings its UserHost and stores OK or ERR together with
    ''' the row's server, feature, user, host, dates, handle and the current time. The database is
    ''' whichever of cnn1 and sqlConn is set, with cnn1 first.
    ''' </summary>
    Private Sub PingHosts(ByVal dtDetailedLogTable As DataTable)
        Dim cv As DataRowView
        Try
            Dim dvDetailedLogTable As New DataView(dtDetailedLogTable)
            ' Only rows whose LingerDate is not null are pinged; the view count logged below is
            ' that number.
            dvDetailedLogTable.RowFilter = "LingerDate Is Not Null"

            DebugLog(Now() & " Number of rows with borrowed licenses: " & dvDetailedLogTable.Count)

            For Each cv In dvDetailedLogTable
                Dim num As Integer
                Dim bPing As Boolean = False
                Dim sHost As String = cv("UserHost").ToString
                ' The loop runs once; Exit For stops early after a successful ping.
                For num = 1 To 1
                    Try
                        ' An exception from Ping is ignored and counts as a failed ping, giving
                        ' ERR.
                        bPing = My.Computer.Network.Ping(sHost)
                    Catch
                    End Try

                    If bPing Then
                        Exit For
                    End If
                Next num

                Dim sPingResult As String
                If bPing Then
                    sPingResult = "OK"
                Else
                    sPingResult = "ERR"
                End If

                ' With neither connection set, the result is not stored anywhere.
                If Not IsNothing(cnn1) Then
                    ' CDate and CInt need CheckedOutDate and LicHandle to be filled; a conversion
                    ' failure jumps to the Catch and stops the remaining rows.
                    MDB_AddTo_tblPingedHosts(cnn1, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CDate(cv("CheckedOutDate")), CDate(cv("LingerDate")), CInt(cv("LicHandle")), Now(), sPingResult)
                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, cv("Server").ToString, cv("Feature").ToString, cv("UserName").ToString, cv("UserHost").ToString, CDate(cv("CheckedOutDate")), CDate(cv("LingerDate")), CInt(cv("LicHandle")), Now(), sPingResult)
                End If
            Next

            ' This clears only the local parameter; the caller's table is not affected.
            dtDetailedLogTable = Nothing
        Catch ex As Exception
            ErrLog(Now() & " Error in BETALM PingHosts: " & ex.ToString)
        End Try
        DebugLog(Now() & " BETALM PingHosts output ready")
    End Sub

End Class
