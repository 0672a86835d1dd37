' Imports license-server report logs into a reporting database. The database is either an OLE DB
' file or SQL Server, picked by the default connection string in the configuration document. The
' form's Load handler reads registry settings and command-line arguments, then runs rlm once, in
' IMPORT mode for a single log or in SERVICE mode for each registry entry, and then ends the
' process. rlm reads each log twice: once from the saved position, for new usage, denials and
' finished sessions, and once in full, for sessions still open. It matches the open sessions
' against those kept from the previous run and saves the new open set. AppendToMDB or
' AppendToSQLServer then writes usage and session rows in transactions of up to 1000 rows.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text

''' <summary>
''' A form used only as an entry point. Its Load handler does all the work and reaches End on every
''' path, normal or failing, so the window is never left open for use. The connection fields below
''' are set by rlm, and PingHosts reads them later, so PingHosts needs them still open.
''' </summary>
Public Class RLMForm

    ''' <summary>
    ''' Log path taken from the second command-line argument. rlm reads it only in IMPORT mode,
    ''' where it is the one file processed. It is left as "" when fewer arguments are given.
    ''' </summary>
    Private sLogFileName As String
    ''' <summary>
    ''' Port text placed before "@" in every PortAtServer value rlm builds. Load sets it from the
    ''' third argument or to "5054". In SERVICE mode rlm overwrites it for each registry entry, so
    ''' the value left after a run belongs to the last entry read.
    ''' </summary>
    Private sPort As String

    ''' <summary>
    ''' Set by rlm only when the configuration picks the OLE DB file. Its being Nothing is the test
    ''' that sends denial rows and ping results to SQL Server instead.
    ''' </summary>
    Private cnn1 As OleDb.OleDbConnection
    ''' <summary>
    ''' Set by rlm when the configuration picks either SQL Server connection string. It stays
    ''' Nothing when the OLE DB file is used or when no known connection name matched.
    ''' </summary>
    Private sqlConn As SqlConnection

    ''' <summary>
    ''' Startup entry. It loads settings from the registry, applies the mode named on the command
    ''' line and ends the process with End, so nothing after this handler runs in the form. Any
    ''' exception, including the ApplicationException rlm throws when the SQL Server test connection
    ''' fails, lands in the outer Catch, which logs it and resets iPing to 0 before End.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arguments() As String

        Try
            Try
                ' Only a stored value of -1 turns debug logging on, and any other number leaves it
                ' off. A missing or non-numeric value throws in CInt, and the empty Catch then
                ' leaves the flag unchanged.
                bDebugLog = (CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1)
            Catch
            End Try
            Dim ver = New Version(Application.ProductVersion)
            DebugLog(Now() & " BELVORIA.exe file version: " & ver.Major & "." & ver.Minor & "." & ver.Build & "." & ver.Revision)

            DebugLog(Now() & " Debug log (ProcessRLM) Load start")

            Try
                ' Lowers the priority of every running process with this name to BelowNormal.
                ' Failures such as a denied access to another user's process are swallowed, so
                ' startup goes on at the normal priority.
                Dim p() As Process = Process.GetProcessesByName("BELVORIA")
                For Each prog As Process In p
                    prog.PriorityClass = ProcessPriorityClass.BelowNormal
                Next
            Catch
            End Try

            ' GetCommandLineArgs puts the program path at index 0, so the mode is at index 1, the
            ' log file at index 2 and the port at index 3. Every argument is written to the debug
            ' log before it is used.
            arguments = Environment.GetCommandLineArgs()
            DebugLog(Now() & " Debug log (ProcessRLM) arguments.Length: " & arguments.Length.ToString)
            For Each sLine As String In arguments
                DebugLog(Now() & " Debug log (ProcessRLM) arguments: " & sLine)
            Next

            If arguments.Length > 0 Then
                ' Preset to 10 so that a failed conversion below keeps 10 as the interval. The
                ' Catch logs the stored text and leaves this value in place.
                iInterval = 10
                Try
                    iInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "Interval", 10))
                Catch ex As Exception
                    ErrLog(Now() & " rlm Error Interval (" & My.Computer.Registry.GetValue(sRegLoc, "Interval", 10).ToString & "): " & ex.Message)
                End Try
                ' Each email setting falls back to an empty string when the registry value is
                ' absent. ToString turns any stored type into text, so these reads do not fail on
                ' type.
                EmailFrom = My.Computer.Registry.GetValue(sRegLoc, "EmailFrom", "").ToString
                EmailTo = My.Computer.Registry.GetValue(sRegLoc, "EmailTo", "").ToString
                EmailSubject = My.Computer.Registry.GetValue(sRegLoc, "EmailSubject", "").ToString
                EmailSubjectUrgent = My.Computer.Registry.GetValue(sRegLoc, "EmailSubjectUrgent", "").ToString
                EmailSMTP = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTP", "").ToString
                EmailSMTPUserName = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPUserName", "").ToString
                ' The password is stored in the registry in the form SimpleCrypt produces.
                ' SimpleCrypt is applied on read, and since it flips each character by 128, one
                ' pass turns the stored text back into the password.
                EmailSMTPPW = SimpleCrypt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPPW", "").ToString)
                ' A blank user name or password is replaced by the literal text "empty". Code that
                ' reads these settings sees a non-blank value even when nothing is configured.
                If EmailSMTPUserName = "" Then
                    EmailSMTPUserName = "empty"
                End If
                If EmailSMTPPW = "" Then
                    EmailSMTPPW = "empty"
                End If
                Try
                    ' A non-numeric stored value is logged together with that value, and the
                    ' credentials mode falls back to 0.
                    EmailSMTPCredentials = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0))
                Catch ex As Exception
                    ErrLog(Now() & " Error EmailSMTPCredentials (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0).ToString & "): " & ex.Message)
                    EmailSMTPCredentials = 0
                End Try
                Try
                    ' Any non-zero number turns SSL on. A value that cannot be converted turns it
                    ' off, without any log entry.
                    EmailSSL = (CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSSL", 0)) <> 0)
                Catch ex As Exception
                    EmailSSL = False
                End Try
                Try
                    ' iPing is 0 when the value is absent or unreadable. The outer Catch of this
                    ' handler also forces it back to 0.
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
                    ' For this value and the next three, a failed conversion resets the setting to
                    ' 0. It is logged only when the stored text is not empty. A blank value makes
                    ' CInt("") throw and falls back quietly, while a value such as "abc" is logged
                    ' and also becomes 0.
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
                ' Lists stored with commas are normalised to semicolons, so "hostA,hostB" becomes
                ' "hostA;hostB". This is done for PingHosts, HostIPtimes and HostIPtime alike.
                sPingHosts = My.Computer.Registry.GetValue(sRegLoc, "PingHosts", "").ToString.Replace(",", ";")
                sHostIPtimes = My.Computer.Registry.GetValue(sRegLoc, "HostIPtimes", "").ToString.Replace(",", ";")
                Try
                    ' Unlike the interval values above, the error log here omits the stored text.
                    ' The fallback is still 0.
                    iHostIPday = CInt(My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0))
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0).ToString <> "" Then
                        ErrLog(Now() & " Error HostIPday: " & ex.Message)
                    End If
                    iHostIPday = 0
                End Try
                sHostIPtime = My.Computer.Registry.GetValue(sRegLoc, "HostIPtime", "").ToString.Replace(",", ";")

                ' The log path is optional on the command line. Without it IMPORT mode gets "" as
                ' the path, File.Exists fails, and rlm logs "file not found".
                If arguments.Length > 2 Then
                    sLogFileName = arguments(2)
                Else
                    sLogFileName = ""
                End If
                DebugLog(Now() & " Debug log (ProcessRLM) sLogFileName: " & sLogFileName)
                ' The default port applies in IMPORT mode. SERVICE mode replaces it for each entry
                ' from the entry's first field.
                If arguments.Length > 3 Then
                    sPort = arguments(3)
                Else
                    sPort = "5054"
                End If
                DebugLog(Now() & " Debug log (ProcessRLM) sPort: " & sPort)

                ' When only the program path is given, reading arguments(1) throws
                ' IndexOutOfRangeException. The outer Catch logs it, and End follows.
                DebugLog(Now() & " Debug log (ProcessRLM) arguments(1): " & arguments(1))
                ' The mode is compared in upper case, so "import" and "Service" are accepted. Any
                ' other mode reaches the bare End and exits without running rlm or writing a log
                ' line.
                If arguments(1).ToUpper = "IMPORT" Then
                    rlm("IMPORT")
                ElseIf arguments(1).ToUpper = "SERVICE" Then
                    rlm("SERVICE")
                Else
                    End
                End If
            End If
            DebugLog(Now() & " Debug log (ProcessRLM) Load end")
        Catch ex As Exception
            ' The error is logged only; no retry follows. End below runs in every case.
            ErrLog(Now() & " Error ProcessRLM: " & ex.Message)
            iPing = 0
        End Try
        End
    End Sub

    ''' <summary>
    ''' Runs one import in the given mode: "IMPORT" for the single file in sLogFileName, or
    ''' "SERVICE" for every tab-separated entry of the RLMlicenses registry value. It opens the
    ''' database chosen by the configuration and parses each log into in-memory tables. It then
    ''' closes sessions left open by the previous run, saves the current open set and appends
    ''' everything through AppendToMDB or AppendToSQLServer before closing the connection. Failures
    ''' within one entry are logged and the loop moves to the next entry.
    ''' </summary>
    Public Sub rlm(ByVal arg As String)
        ' Usage snapshots, one row per feature name per usage line of a log. AppendTo* turns each
        ' into a usage record and counts its lingering sessions.
        Dim dtFeatureUsage As New DataTable("FeatureUsage")
        ' Sessions with both times known. These are rows from the incremental read that have
        ' check-in and checkout times, plus stored open sessions that the matching step closes.
        ' This table is what AppendTo* writes as detailed user rows.
        Dim dtDetailedLogTable As New DataTable("DetailedLogTable")
        ' Sessions still open, meaning checked out with no check-in, found by the full re-read of
        ' each log. They are handed to the store at the end of the run so that the next run can
        ' match them. It has the extra CheckedOutDateOrg column, which the other session table
        ' lacks.
        Dim dtDetailedLogTablePrev As New DataTable("DetailedLogTable")
        Dim RLMlicenses(), RLMPortServer, RLMServer, RLMFullPath, RLMKeptField As String
        Dim sSplit() As String
        Dim RLMLastRowID As Long
        Dim bRLMignore, bRLMreread As Boolean
        Dim denyStartTim, denyLogTim As DateTime
        Dim i As Integer

        dtFeatureUsage.Columns.Add("PortAtServer")
        dtFeatureUsage.Columns.Add("Feature")
        dtFeatureUsage.Columns.Add("DateTime", Type.GetType("System.DateTime"))
        dtFeatureUsage.Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("UsedLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("FeatureStatus")

        dtDetailedLogTable.Columns.Add("PortAtServer")
        dtDetailedLogTable.Columns.Add("Server")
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

        dtDetailedLogTablePrev.Columns.Add("PortAtServer")
        dtDetailedLogTablePrev.Columns.Add("Server")
        dtDetailedLogTablePrev.Columns.Add("Port")
        dtDetailedLogTablePrev.Columns.Add("UserName")
        dtDetailedLogTablePrev.Columns.Add("UserHost")
        dtDetailedLogTablePrev.Columns.Add("Display")
        dtDetailedLogTablePrev.Columns.Add("Feature")
        dtDetailedLogTablePrev.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrev.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrev.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrev.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTablePrev.Columns.Add("Reserved")
        dtDetailedLogTablePrev.Columns.Add("LicenseType")
        dtDetailedLogTablePrev.Columns.Add("Licenses")
        ' CheckedOutDateOrg exists only in this table and its clones. The matching step compares
        ' it with the checkout time seen in the current log to decide whether a stored session
        ' needs a closing row.
        dtDetailedLogTablePrev.Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrev.Columns.Add("LicenseSystem")

        Dim dtDetailedLogTableInOnly As DataTable
        ' The in-only and in-out tables copy this column layout but start with no rows. The in-out
        ' table holds completed sessions from the full re-read and is the other side of the
        ' matching step.
        dtDetailedLogTableInOnly = dtDetailedLogTablePrev.Clone
        Dim dtDetailedLogTableInOut As DataTable
        dtDetailedLogTableInOut = dtDetailedLogTablePrev.Clone
        Dim dtLogTablePrev As DataTable
        ' Starts as an empty clone, so the matching loop always has a table with the expected
        ' columns. If loading the stored sessions fails, that loop simply runs zero times.
        dtLogTablePrev = dtDetailedLogTablePrev.Clone

        Dim lmstatError() As String = Nothing
        Dim bTempCopy As Boolean

        Dim tempValue As DataRow
        Dim sRLMLastRowString As String = ""
        Dim RLMIncomingImport As New RlmRptLog
        Dim dsLog As DataSet
        Dim cnStr As String = ""

        Dim drUsage As DataRow
        ' Added 201611219 to allow using Connectionstrings in configData.xml
        Dim dtPortsFound As New DataTable
        dtPortsFound.Columns.Add("Feature")
        dtPortsFound.Columns.Add("UserName")
        dtPortsFound.Columns.Add("HostName")
        dtPortsFound.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        Dim dtPortsServed As New DataTable
        dtPortsServed.Columns.Add("Feature")
        dtPortsServed.Columns.Add("UserName")
        dtPortsServed.Columns.Add("HostName")
        dtPortsServed.Columns.Add("Data_Out", Type.GetType("System.DateTime"))
        dtPortsServed.Columns.Add("Data_In", Type.GetType("System.DateTime"))


        Dim configDoc As New Xml.XmlDocument
        Dim CS As New clsConfigurationSettings
        ' Loads the configuration XML. The connectionStrings node is then searched for the entry
        ' whose name equals the default connection name.
        CS.loadConfigDoc(configDoc)
        Dim connectionStrings As Xml.XmlNode = configDoc.SelectSingleNode("configuration/connectionStrings")
        Dim defaultConnectSTR As String
        Dim dbstring As String
        Dim serverstring As String
        Dim MDBstring As String

        ' The default name picks one of three branches. Any other name leaves MDBstring, dbstring
        ' and serverstring unset, so no connection is opened and every later store step is skipped
        ' by its empty-string tests.
        defaultConnectSTR = CS.ReadDefaultConnectionString

        ' OLE DB file branch. Only the file path after ";Data Source=" is kept, and the first
        ' matching entry ends the search.
        If defaultConnectSTR = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            For Each item As Xml.XmlNode In connectionStrings
                If item.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                    MDBstring = item.Attributes("connectionString").Value
                    ' "; Data Source=".Length - 1 equals the length of ";Data Source=", so the
                    ' substring starts right after the marker. For "Provider=P;Data
                    ' Source=\"C:\x.mdb\"" the marker is at index 10, the substring starts at 23,
                    ' and Trim removes the quotes to leave C:\x.mdb.
                    MDBstring = MDBstring.Substring(MDBstring.IndexOf(";Data Source=") + "; Data Source=".Length - 1).Trim(New Char() {""""c})
                    cnStr = MDBstring
                    Exit For
                End If
            Next
        ElseIf defaultConnectSTR = "ConnectionStringServer" Then
            For Each item As Xml.XmlNode In connectionStrings
                If item.Attributes("name").Value = "ConnectionStringServer" Then
                    dbstring = item.Attributes("connectionString").Value
                    ' cnStr keeps a copy without the MultipleActiveResultSets option and is used
                    ' only for the masked debug log line. dbstring itself gets the option appended
                    ' when it is absent, and this is the string used to open the connection.
                    cnStr = dbstring.Replace("MultipleActiveResultSets=True;", "")

                    If Not dbstring.Contains("MultipleActiveResultSets") Then
                        dbstring = dbstring & "MultipleActiveResultSets=True;"
                    End If

                    Try
                        ' A test open before any log is read. A failure here is rethrown as
                        ' ApplicationException, which leaves rlm at once: no log is read and no
                        ' registry position is changed. The Load handler's Catch logs it.
                        Using connection As New SqlConnection(dbstring)
                            connection.Open()

                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If
            Next
        ElseIf defaultConnectSTR = "Connectionstring" Then
            ' Same handling as the "ConnectionStringServer" branch, but the result goes into
            ' serverstring. Later steps check dbstring before serverstring, and only one of the
            ' two is ever set by a run.
            For Each item As Xml.XmlNode In connectionStrings
                If item.Attributes("name").Value = "Connectionstring" Then
                    serverstring = item.Attributes("connectionString").Value
                    cnStr = serverstring.Replace("MultipleActiveResultSets=True;", "")

                    If Not serverstring.Contains("MultipleActiveResultSets") Then
                        serverstring = serverstring & "MultipleActiveResultSets=True;"
                    End If

                    Try
                        Using connection As New SqlConnection(serverstring)
                            connection.Open()

                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If
            Next
        End If
        'End of Connectionstring

        DebugLog(Now() & " Debug log (ProcessRLM) database: " & System.Text.RegularExpressions.Regex.Replace(cnStr, "(?i)(password|pwd)\s*=[^;]*", "$1=*****"))

        Dim prevTransaction As SqlTransaction = Nothing
        Dim sqlcmd As New SqlCommand
        Dim dTimeStamp As DateTime
        ' Run start time passed to AppendTo*. Those methods overwrite their copy for each row they
        ' write, so this value does not decide any stored timestamp.
        dTimeStamp = Now()

        ' VB string comparison treats Nothing as equal to String.Empty, so an unset string counts
        ' as empty. This same order of tests, OLE DB file first, then dbstring, then serverstring,
        ' picks the store at every later step of rlm.
        If Not MDBstring = String.Empty Then
            cnn1 = MDB_OpenDB(MDBstring)
            Dim cmd1 As New OleDb.OleDbCommand
            cmd1.Connection = cnn1
        Else
            If Not dbstring = String.Empty Then
                sqlConn = SQLServer_OpenDB(dbstring)
            ElseIf Not serverstring = String.Empty Then
                sqlConn = SQLServer_OpenDB(serverstring)
            End If
            ' sqlConn is Nothing when no connection name matched. In that case denial writes reach
            ' SQLServer_AddDeniedUserLog with Nothing.
            sqlcmd.Connection = sqlConn

        End If
        Dim iEntries As Integer
        DebugLog(Now() & " RLM arg: " & arg)
        Try
            ' In IMPORT mode the count stays 1. In SERVICE mode it becomes the number of registry
            ' entries.
            iEntries = 1
            ' Each registry number converts to Boolean, so any non-zero value means True.
            ' RLMFeatureVersion defaults to -1 and is therefore on when absent, while the other
            ' two default to off. Each flag adds its own rows independently: with all three on,
            ' each log row yields four rows, two named "Product Version" and two named "Product".
            Dim bFeature As Boolean = CInt(My.Computer.Registry.GetValue(sRegLoc, "RLMFeature", 0))
            Dim bFeatureVersion As Boolean = CInt(My.Computer.Registry.GetValue(sRegLoc, "RLMFeatureVersion", -1))
            Dim bFeatureVersionBoth As Boolean = CInt(My.Computer.Registry.GetValue(sRegLoc, "RLMFeatureVersionBoth", 0))
            If arg = "SERVICE" Then
                ' The value is read as a multi-string. In IMPORT mode iEntries stays 1, so the loop
                ' below runs once over sLogFileName.
                RLMlicenses = My.Computer.Registry.GetValue(sRegLoc, "RLMlicenses", Nothing)
                If Not RLMlicenses Is Nothing Then
                    iEntries = RLMlicenses.Length
                    DebugLog(Now() & " RLM sl: " & iEntries.ToString)
                End If
            End If
            ' SERVICE mode with no RLMlicenses value processes nothing, but the database steps
            ' after this Try still run. They clear the stored open sessions and write empty
            ' tables.
            If arg = "IMPORT" OrElse (arg = "SERVICE" And Not RLMlicenses Is Nothing And iEntries > 0) Then
                For i = 0 To iEntries - 1
                    Try
                        If arg = "SERVICE" Then
                            ' An entry holds seven tab-separated fields: port@server, a server
                            ' override, a field that is kept as it is, the log path, an ignore
                            ' flag, the last row ID and the last row string.
                            sSplit = RLMlicenses(i).Split(vbTab)
                            ' A short entry is logged and processing continues. Reading a missing
                            ' field then throws, the per-entry Catch logs it, and the entry is
                            ' skipped with its registry text left unchanged.
                            If sSplit.Length <> 7 Then
                                ErrLog(Now() & " Error in ProcessRLM: Problem with registry key RLMlicenses, i=" & i & ", aSplit.Lenght=" & sSplit.Length)
                            End If
                            RLMPortServer = sSplit(0)
                            ' The port is the text before the first "@", so "5053@lic1" gives
                            ' "5053". It replaces the command-line port for every row built from
                            ' this entry.
                            sPort = RLMPortServer.Split("@")(0)
                            RLMServer = sSplit(1)
                            RLMKeptField = sSplit(2)
                            RLMFullPath = sSplit(3)
                            ' Only "TRUE" in any case skips the entry's log. Any other text,
                            ' including an empty field, means the log is processed.
                            If sSplit(4).ToUpper = "TRUE" Then
                                bRLMignore = True
                            Else
                                bRLMignore = False
                            End If
                            ' A non-numeric or empty row ID counts as 0, which makes the reader
                            ' start again from the beginning.
                            If IsNumeric(sSplit(5)) Then
                                RLMLastRowID = CLng(sSplit(5))
                            Else
                                RLMLastRowID = 0
                            End If
                            sRLMLastRowString = sSplit(6)

                            DebugLog(Now() & " Debug log (ProcessRLM) RLMPortServer=" & RLMPortServer)
                            DebugLog(Now() & " Debug log (ProcessRLM) RLMServer=" & RLMServer)
                            DebugLog(Now() & " Debug log (ProcessRLM) RLMFullPath=" & RLMFullPath)
                            DebugLog(Now() & " Debug log (ProcessRLM) bRLMignore=" & bRLMignore.ToString)
                            DebugLog(Now() & " Debug log (ProcessRLM) RLMLastRowID=" & RLMLastRowID)
                            DebugLog(Now() & " Debug log (ProcessRLM) strRLMLastRowString=" & sRLMLastRowString)
                        Else
                            'arg="IMPORT"
                            RLMLastRowID = 0
                            ' IMPORT mode always reads the whole file and never skips it. Nothing
                            ' is written back to the registry for it.
                            bRLMignore = False
                            RLMFullPath = sLogFileName
                        End If
                        If RLMLastRowID = 0 Then
                            ' ID 0 means no position is saved yet, so the reader is told to read
                            ' the whole log rather than continue.
                            bRLMreread = True
                        Else
                            bRLMreread = False
                        End If
                        If Not bRLMignore Then
                            If File.Exists(RLMFullPath) Then
                                Dim tempPath As String
                                ' Optional folder for the working copy, taken from the "temp"
                                ' registry value.
                                tempPath = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                                ' An empty registry value compares equal to Nothing in VB, so it
                                ' falls back to the system temp folder.
                                If tempPath = Nothing Then
                                    tempPath = Path.GetTempPath
                                Else
                                    ' Environment variables are expanded and the path is made
                                    ' absolute with exactly one trailing backslash. "%TEMP%\work\"
                                    ' and "%TEMP%\work" both end as the expanded folder followed
                                    ' by one "\".
                                    tempPath = Path.GetFullPath(Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd("\") + "\"
                                End If
                                ' One fixed file name is shared by every entry, so each entry
                                ' overwrites the previous entry's copy.
                                tempPath = tempPath & "RLMdata.log"
                                Try
                                    ' A read-only attribute on an old copy would make the delete
                                    ' below fail, so attributes are cleared first. Each step logs
                                    ' its own failure and goes on, so one failed step does not
                                    ' stop the later ones.
                                    If File.Exists(tempPath) Then
                                        File.SetAttributes(tempPath, FileAttributes.Normal)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (ProcessRLM) SetAttributes error: " & ex.Message)
                                End Try
                                Try
                                    If File.Exists(tempPath) Then
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (ProcessRLM) DeleteFile error: " & ex.Message)
                                End Try
                                Try
                                    ' Overwrites any copy left behind by a failed delete. A failed
                                    ' copy is logged as an error, and reading then falls back to
                                    ' the source log, as handled below.
                                    My.Computer.FileSystem.CopyFile(RLMFullPath, tempPath, True)
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (ProcessRLM) CopyFile error: " & ex.Message)
                                    ErrLog(Now() & " Error in ProcessRLM CopyFile error: " & ex.Message)
                                End Try
                                Try
                                    If File.Exists(tempPath) Then
                                        ' The fresh copy may carry the source's read-only
                                        ' attribute. Clearing it here keeps the delete after
                                        ' parsing from failing.
                                        File.SetAttributes(tempPath, FileAttributes.Normal)
                                    End If
                                Catch ex As Exception
                                    DebugLog(Now() & " Debug log (ProcessRLM) SetAttributes error: " & ex.Message)
                                End Try
                                ' If the copy failed, the original log is read in place. bTempCopy
                                ' then stays False, so the delete at the end only ever removes
                                ' the temporary copy and never the source log.
                                If Not File.Exists(tempPath) Then
                                    tempPath = RLMFullPath
                                    bTempCopy = False
                                Else
                                    bTempCopy = True
                                End If
                                DebugLog(Now() & " Debug log (ProcessRLM) tempPath=" & tempPath)
                                ' Reads the file from the saved position given by RLMLastRowID and
                                ' sRLMLastRowString. The code below looks for tables named
                                ' Denials, Detailed and Log and skips any that is absent.
                                dsLog = RLMIncomingImport.ReadRptLogFile(tempPath, bRLMreread, RLMLastRowID, sRLMLastRowString)
                                ' After the read, the row string is compared with this marker.
                                ' When it matches, the position is reset and the same file is read
                                ' again from the start.
                                If sRLMLastRowString = "FENROTOR World Re-read this log" Then
                                    DebugLog(Now() & " Debug log (ProcessRLM) FENROTOR World Re-read this log")
                                    bRLMreread = True
                                    RLMLastRowID = 0
                                    sRLMLastRowString = ""
                                    dsLog = RLMIncomingImport.ReadRptLogFile(tempPath, bRLMreread, RLMLastRowID, sRLMLastRowString)
                                End If
                                ' Denials go to the store at once, row by row, and not through the
                                ' batched AppendTo* step. One failing row stops the rest of this
                                ' entry's denials, and the error is logged once.
                                If Not dsLog Is Nothing AndAlso dsLog.Tables.Count > 0 AndAlso Not dsLog.Tables("Denials") Is Nothing Then
                                    Try
                                        DebugLog(Now() & " RLM rows for number of denials found: " & dsLog.Tables("Denials").Rows.Count.ToString)
                                        ' Every denial row gets the same end time of 1 Jan
                                        ' 2001. First and last denial time are the row's
                                        ' DateAndTime, in the MDB and SQL Server calls alike.
                                        Dim denyEndTim As DateTime = DateSerial(2001, 1, 1)
                                        For Each drFeature As DataRow In dsLog.Tables("Denials").Rows
                                            ' The logged time and the start time are the same
                                            ' moment, the row's DateAndTime.
                                            denyStartTim = CDate(drFeature("DateAndTime")) : denyLogTim = denyStartTim
                                            ' The MDB calls pass the DateAndTime column again,
                                            ' while the SQL Server calls pass denyStartTim. Both
                                            ' hold the same value.
                                            If bFeatureVersion Then
                                                If Not IsNothing(cnn1) Then
                                                    MDB_AddDeniedUserLog(cnn1, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString & " " & drFeature("Version").ToString, CDate(drFeature("DateAndTime")), denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                Else
                                                    SQLServer_AddDeniedUserLog(sqlConn, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString & " " & drFeature("Version").ToString, denyStartTim, denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                End If
                                            End If
                                            If bFeature Then
                                                If Not IsNothing(cnn1) Then
                                                    MDB_AddDeniedUserLog(cnn1, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString, CDate(drFeature("DateAndTime")), denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                Else
                                                    SQLServer_AddDeniedUserLog(sqlConn, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString, denyStartTim, denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                End If
                                            End If
                                            If bFeatureVersionBoth Then
                                                If Not IsNothing(cnn1) Then
                                                    MDB_AddDeniedUserLog(cnn1, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString & " " & drFeature("Version").ToString, CDate(drFeature("DateAndTime")), denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                    MDB_AddDeniedUserLog(cnn1, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString, CDate(drFeature("DateAndTime")), denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                Else
                                                    SQLServer_AddDeniedUserLog(sqlConn, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString & " " & drFeature("Version").ToString, denyStartTim, denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                    SQLServer_AddDeniedUserLog(sqlConn, drFeature("User").ToString, drFeature("Host").ToString, drFeature("Product").ToString, denyStartTim, denyLogTim, denyEndTim, CInt(drFeature("Count")))
                                                End If
                                            End If
                                        Next
                                    Catch ex As Exception
                                        ErrLog(Now() & " Error saving DORRORIA denial data. " & ex.Message)
                                    End Try
                                End If

                                ' Rows from the incremental read. Only rows with both a check-in
                                ' and a checkout time become finished sessions. Rows with only a
                                ' check-in time go to the in-only table, and rows with only a
                                ' checkout time are ignored here; the full re-read below collects
                                ' those.
                                If Not dsLog Is Nothing AndAlso dsLog.Tables.Count > 0 AndAlso Not dsLog.Tables("Detailed") Is Nothing Then
                                    DebugLog(Now() & " Debug log (ProcessRLM) Row Count2=" & dsLog.Tables("Detailed").Rows.Count)
                                    For Each drFeature As DataRow In dsLog.Tables("Detailed").Rows
                                        If Not IsDBNull(drFeature("DateAndTimeIn")) And Not IsDBNull(drFeature("DateAndTimeOut")) Then
                                            If bFeatureVersion Then
                                                tempValue = dtDetailedLogTable.NewRow
                                                ' PortAtServer always uses the server named in the
                                                ' log, while the Server column takes the entry's
                                                ' override when one is set. Usage rows below put the
                                                ' override into PortAtServer instead.
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                ' Formatting to minutes and parsing back drops the
                                                ' seconds, so 14:37:52 is stored as 14:37. Check-in
                                                ' and checkout times are truncated the same way.
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                ' The handle is read as hexadecimal, so "1a" becomes
                                                ' 26. A handle that is not valid hex throws, and the
                                                ' per-entry Catch ends this entry.
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTable.Rows.Add(tempValue)
                                            End If
                                            If bFeature Then
                                                tempValue = dtDetailedLogTable.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTable.Rows.Add(tempValue)
                                            End If
                                            ' Adds one row named "Product Version" and one named
                                            ' "Product" for the same session, independently of the
                                            ' two flags above.
                                            If bFeatureVersionBoth Then
                                                tempValue = dtDetailedLogTable.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTable.Rows.Add(tempValue)

                                                tempValue = dtDetailedLogTable.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTable.Rows.Add(tempValue)
                                            End If
                                        ElseIf Not IsDBNull(drFeature("DateAndTimeIn")) And IsDBNull(drFeature("DateAndTimeOut")) Then
                                            ' Sessions with a check-in time but no checkout time
                                            ' are built the same way but have no CheckedOutDate.
                                            If bFeatureVersion Then
                                                tempValue = dtDetailedLogTableInOnly.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOnly.Rows.Add(tempValue)
                                            End If
                                            If bFeature Then
                                                tempValue = dtDetailedLogTableInOnly.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOnly.Rows.Add(tempValue)
                                            End If
                                            If bFeatureVersionBoth Then
                                                tempValue = dtDetailedLogTableInOnly.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOnly.Rows.Add(tempValue)

                                                tempValue = dtDetailedLogTableInOnly.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOnly.Rows.Add(tempValue)
                                            End If
                                        End If
                                    Next
                                End If
                                ' Usage lines become one snapshot per feature name, keyed by
                                ' PortAtServer and timestamped with the line's DateAndTime.
                                If Not dsLog Is Nothing AndAlso dsLog.Tables.Count > 0 AndAlso Not dsLog.Tables("Log") Is Nothing Then
                                    For Each drFeature As DataRow In dsLog.Tables("Log").Rows
                                        If bFeatureVersion Then
                                            drUsage = dtFeatureUsage.NewRow
                                            If RLMServer = "" Then
                                                ' When the entry sets a server override,
                                                ' PortAtServer uses it in place of the log's server
                                                ' name.
                                                drUsage("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                            Else
                                                drUsage("PortAtServer") = sPort & "@" & RLMServer
                                            End If
                                            drUsage("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                            drUsage("DateTime") = drFeature("DateAndTime")
                                            ' A missing or empty Count is stored as 0 available
                                            ' licences. AppendTo* still treats such a row as
                                            ' having a count, because "0" is not empty text.
                                            If Not IsDBNull(drFeature("Count")) AndAlso drFeature("Count") <> "" Then
                                                drUsage("AvailableLicences") = drFeature("Count")
                                            Else
                                                drUsage("AvailableLicences") = 0
                                            End If
                                            ' Cur_Use is copied as it is into an Int32 column. A
                                            ' non-numeric value throws, and the per-entry Catch
                                            ' ends this entry.
                                            drUsage("UsedLicences") = drFeature("Cur_Use")
                                            drUsage("FeatureStatus") = ""
                                            dtFeatureUsage.Rows.Add(drUsage)
                                        End If
                                        If bFeature Then
                                            drUsage = dtFeatureUsage.NewRow
                                            If RLMServer = "" Then
                                                drUsage("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                            Else
                                                drUsage("PortAtServer") = sPort & "@" & RLMServer
                                            End If
                                            drUsage("Feature") = drFeature("Product").ToString
                                            drUsage("DateTime") = drFeature("DateAndTime")
                                            If Not IsDBNull(drFeature("Count")) AndAlso drFeature("Count") <> "" Then
                                                drUsage("AvailableLicences") = drFeature("Count")
                                            Else
                                                drUsage("AvailableLicences") = 0
                                            End If
                                            drUsage("UsedLicences") = drFeature("Cur_Use")
                                            drUsage("FeatureStatus") = ""
                                            dtFeatureUsage.Rows.Add(drUsage)
                                        End If
                                        If bFeatureVersionBoth Then
                                            drUsage = dtFeatureUsage.NewRow
                                            If RLMServer = "" Then
                                                drUsage("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                            Else
                                                drUsage("PortAtServer") = sPort & "@" & RLMServer
                                            End If
                                            drUsage("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                            drUsage("DateTime") = drFeature("DateAndTime")
                                            If Not IsDBNull(drFeature("Count")) AndAlso drFeature("Count") <> "" Then
                                                drUsage("AvailableLicences") = drFeature("Count")
                                            Else
                                                drUsage("AvailableLicences") = 0
                                            End If
                                            drUsage("UsedLicences") = drFeature("Cur_Use")
                                            drUsage("FeatureStatus") = ""
                                            dtFeatureUsage.Rows.Add(drUsage)

                                            drUsage = dtFeatureUsage.NewRow
                                            If RLMServer = "" Then
                                                drUsage("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                            Else
                                                drUsage("PortAtServer") = sPort & "@" & RLMServer
                                            End If
                                            drUsage("Feature") = drFeature("Product").ToString
                                            drUsage("DateTime") = drFeature("DateAndTime")
                                            If Not IsDBNull(drFeature("Count")) AndAlso drFeature("Count") <> "" Then
                                                drUsage("AvailableLicences") = drFeature("Count")
                                            Else
                                                drUsage("AvailableLicences") = 0
                                            End If
                                            drUsage("UsedLicences") = drFeature("Cur_Use")
                                            drUsage("FeatureStatus") = ""
                                            dtFeatureUsage.Rows.Add(drUsage)
                                        End If
                                    Next
                                End If
                                ' A full re-read that ignores the saved position. A checkout made
                                ' before that position and never checked in would not appear in
                                ' the incremental read, so the open-session set has to come from
                                ' the whole log.
                                dsLog = RLMIncomingImport.ReadRptLogFile(tempPath, True, 0, "")
                                If Not dsLog Is Nothing AndAlso dsLog.Tables.Count > 0 AndAlso Not dsLog.Tables("Detailed") Is Nothing Then
                                    DebugLog(Now() & " Debug log (ProcessRLM) Row Count2=" & dsLog.Tables("Detailed").Rows.Count)
                                    For Each drFeature As DataRow In dsLog.Tables("Detailed").Rows
                                        ' Only a checkout time means the session is still open.
                                        ' These rows go to the set handed to the store and have no
                                        ' SnapShotDate.
                                        If IsDBNull(drFeature("DateAndTimeIn")) And Not IsDBNull(drFeature("DateAndTimeOut")) Then
                                            If bFeatureVersion Then
                                                tempValue = dtDetailedLogTablePrev.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTablePrev.Rows.Add(tempValue)
                                            End If
                                            If bFeature Then
                                                tempValue = dtDetailedLogTablePrev.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTablePrev.Rows.Add(tempValue)
                                            End If
                                            If bFeatureVersionBoth Then
                                                tempValue = dtDetailedLogTablePrev.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTablePrev.Rows.Add(tempValue)

                                                tempValue = dtDetailedLogTablePrev.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTablePrev.Rows.Add(tempValue)
                                            End If
                                        ElseIf Not IsDBNull(drFeature("DateAndTimeIn")) And Not IsDBNull(drFeature("DateAndTimeOut")) Then
                                            'DateAndTimeIn And DateAndTimeOut
                                            If bFeatureVersion Then
                                                ' Sessions with both times, taken from the full
                                                ' read. The matching step compares them with the
                                                ' stored open sessions of the previous run.
                                                tempValue = dtDetailedLogTableInOut.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOut.Rows.Add(tempValue)
                                            End If
                                            If bFeature Then
                                                tempValue = dtDetailedLogTableInOut.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOut.Rows.Add(tempValue)
                                            End If
                                            If bFeatureVersionBoth Then
                                                tempValue = dtDetailedLogTableInOut.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString & " " & drFeature("Version").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOut.Rows.Add(tempValue)

                                                tempValue = dtDetailedLogTableInOut.NewRow
                                                tempValue("PortAtServer") = sPort & "@" & drFeature("Server").ToString
                                                tempValue("Port") = sPort
                                                If RLMServer = "" Then
                                                    tempValue("Server") = drFeature("Server").ToString
                                                Else
                                                    tempValue("Server") = RLMServer
                                                End If
                                                tempValue("Feature") = drFeature("Product").ToString
                                                tempValue("SnapShotDate") = CDate(Format(drFeature("DateAndTimeIn"), "yyyy-MM-dd HH:mm"))
                                                tempValue("UserName") = drFeature("User").ToString
                                                tempValue("UserHost") = drFeature("Host").ToString
                                                tempValue("Display") = ""
                                                tempValue("CheckedOutDate") = CDate(Format(drFeature("DateAndTimeOut"), "yyyy-MM-dd HH:mm"))
                                                tempValue("LicHandle") = Int32.Parse(drFeature("Handle").ToString, Globalization.NumberStyles.HexNumber)
                                                tempValue("Licenses") = CInt(drFeature("Licenses"))
                                                tempValue("LicenseSystem") = "RLM"
                                                dtDetailedLogTableInOut.Rows.Add(tempValue)
                                            End If
                                        End If
                                    Next
                                End If
                                Try
                                    ' Only the temporary copy is deleted. A failure here is
                                    ' ignored, and the next entry's copy overwrites the file
                                    ' anyway.
                                    If bTempCopy Then
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    End If
                                Catch ex As Exception

                                End Try
                                Try

                                    DebugLog(Now() & " Debug log (ProcessRLM) dtFeatureUsage.Rows.Count: " & dtFeatureUsage.Rows.Count.ToString)
                                    DebugLog(Now() & " Debug log (ProcessRLM) dtDetailedLogTablePrev.Rows.Count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                                Catch
                                End Try
                            Else
                                DebugLog(Now() & " Error in ProcessRLM: file not found: " & RLMFullPath)
                                ErrLog(Now() & " Error in ProcessRLM: file not found: " & RLMFullPath)
                            End If
                        End If
                        If arg = "SERVICE" Then
                            ' The entry is rebuilt with the position left after reading, and the
                            ' raw ignore field is kept. The whole array is written back after each
                            ' entry, so progress already made survives a failure in a later entry.
                            RLMlicenses(i) = RLMPortServer & vbTab & RLMServer & vbTab & RLMKeptField & vbTab & RLMFullPath & vbTab & sSplit(4) & vbTab & RLMLastRowID.ToString & vbTab & sRLMLastRowString
                            Microsoft.Win32.Registry.SetValue(sRegLoc, "RLMlicenses", RLMlicenses)
                        End If
                    Catch ex As Exception
                        ' A failure in one entry is logged with its index, and the loop goes on
                        ' with the next entry. That entry's registry text keeps its old position,
                        ' so the same part of the log is read again on the next run.
                        DebugLog(Now() & " Error in ProcessRLM inner2 (i=" & i.ToString & "): " & ex.Message)
                        ErrLog(Now() & " Error in ProcessRLM inner2 (i=" & i.ToString & "): " & ex.Message)
                    End Try
                Next
            End If
        Catch ex As Exception
            DebugLog(Now() & " Error in ProcessRLM inner: " & ex.Message)
            ErrLog(Now() & " Error in ProcessRLM inner: " & ex.Message)
        End Try

        DebugLog(Now() & " RLM AppendTo DB 2a")
        Try
            ' Loads the open sessions stored by the previous run. A failure is logged, and
            ' dtLogTablePrev stays the empty clone, so no session gets closed.
            If Not MDBstring = String.Empty And (Not dtDetailedLogTable Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                dtLogTablePrev = MDBGetLogTablePrev(cnn1)
            ElseIf Not dbstring = String.Empty And (Not dtDetailedLogTable Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                dtLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            ElseIf Not serverstring = String.Empty And (Not dtDetailedLogTable Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                dtLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM GetLogTablePrev: " & ex.ToString)
        End Try
        DebugLog(Now() & " RLM AppendTo DB 2b")
        Try
            ' For each stored open session, looks for a completed session in this run's full read
            ' with the same Server, Feature, UserName, UserHost and LicHandle. With 50 stored rows
            ' and 200 completed rows this can make up to 10,000 comparisons.
            For i = 0 To dtLogTablePrev.Rows.Count - 1
                For j As Integer = 0 To dtDetailedLogTableInOut.Rows.Count - 1
                    If Not IsDBNull(dtDetailedLogTableInOut.Rows(j)("Server")) AndAlso (dtLogTablePrev.Rows(i)("Server").ToString = dtDetailedLogTableInOut.Rows(j)("Server").ToString And dtLogTablePrev.Rows(i)("Feature").ToString = dtDetailedLogTableInOut.Rows(j)("Feature").ToString And dtLogTablePrev.Rows(i)("UserName").ToString = dtDetailedLogTableInOut.Rows(j)("UserName").ToString And dtLogTablePrev.Rows(i)("UserHost").ToString = dtDetailedLogTableInOut.Rows(j)("UserHost").ToString And dtLogTablePrev.Rows(i)("LicHandle").ToString = dtDetailedLogTableInOut.Rows(j)("LicHandle").ToString) Then
                        ' A closing row is added only when the stored original checkout time
                        ' differs from the checkout time in the matching completed row. When they
                        ' are equal, nothing is added.
                        If Not dtLogTablePrev.Rows(i)("CheckedOutDateOrg").ToString = dtDetailedLogTableInOut.Rows(j)("CheckedOutDate").ToString Then
                            tempValue = dtDetailedLogTable.NewRow
                            tempValue("PortAtServer") = dtLogTablePrev.Rows(i)("PortAtServer")
                            tempValue("Port") = dtLogTablePrev.Rows(i)("Port")
                            tempValue("Server") = dtLogTablePrev.Rows(i)("Server")
                            tempValue("Feature") = dtLogTablePrev.Rows(i)("Feature")
                            ' The check-in time comes from this run, while the checkout time,
                            ' linger date, licence count and licence system come from the stored
                            ' row. LicenseType is set to "".
                            tempValue("SnapShotDate") = dtDetailedLogTableInOut.Rows(j)("SnapShotDate")
                            tempValue("UserName") = dtLogTablePrev.Rows(i)("UserName")
                            tempValue("UserHost") = dtLogTablePrev.Rows(i)("UserHost")
                            tempValue("Display") = ""
                            tempValue("CheckedOutDate") = dtLogTablePrev.Rows(i)("CheckedOutDate")
                            tempValue("LingerDate") = dtLogTablePrev.Rows(i)("LingerDate")
                            tempValue("LicHandle") = dtLogTablePrev.Rows(i)("LicHandle")
                            tempValue("LicenseType") = ""
                            tempValue("Licenses") = dtLogTablePrev.Rows(i)("Licenses")
                            tempValue("LicenseSystem") = dtLogTablePrev.Rows(i)("LicenseSystem")
                            dtDetailedLogTable.Rows.Add(tempValue)
                        End If
                        ' Only the first matching completed row is used for each stored session,
                        ' so a stored session is never closed twice in one run.
                        Exit For
                    End If
                Next
            Next
            Try
                DebugLog(Now() & " RLM Debug log (ProcessRLM) dtDetailedLogTable.Rows.Count: " & dtDetailedLogTable.Rows.Count.ToString)
            Catch
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM: comp " & ex.ToString)
        End Try
        DebugLog(Now() & " RLM AppendTo DB 2c")
        Try
            ' When this run found open checkouts they are handed to the store. When it found
            ' none, the stored RLM rows are cleared, so next run's matching starts empty.
            ' prevTransaction is always Nothing here.
            If Not dtDetailedLogTablePrev Is Nothing AndAlso dtDetailedLogTablePrev.Rows.Count > 0 Then
                DebugLog(Now() & " RLM PutLogTablePrev append count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                If Not MDBstring = String.Empty Then
                    ' The prevTransaction passed below is still Nothing at this point.
                    MDBPutLogTablePrev(cnn1, dtDetailedLogTablePrev)
                ElseIf Not dbstring = String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, prevTransaction, dtDetailedLogTablePrev)
                ElseIf Not serverstring = String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, prevTransaction, dtDetailedLogTablePrev)
                End If

            Else
                If Not MDBstring = String.Empty Then
                    MDBClearLogTablePrev(cnn1, "RLM")
                ElseIf Not dbstring = String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "RLM")
                ElseIf Not serverstring = String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "RLM")
                End If
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM PutLogTablePrev: " & ex.ToString)
        End Try
        DebugLog(Now() & " RLM PutLogTablePrev ready")

        If Not IsNothing(dtDetailedLogTable) AndAlso dtDetailedLogTable.Rows.Count > 0 Then
            DebugLog(Now() & " RLM dtDetailedLogTable count: " & dtDetailedLogTable.Rows.Count.ToString)
        End If
        If Not IsNothing(dtFeatureUsage) AndAlso dtFeatureUsage.Rows.Count > 0 Then
            DebugLog(Now() & " RLM dtFeatureUsage count: " & dtFeatureUsage.Rows.Count.ToString)
        End If

        Try
            If Not MDBstring = String.Empty Then
                ' The same table is passed as both the lingering-count source and the rows to
                ' write.
                AppendToMDB(cnn1, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf Not dbstring = String.Empty Then
                AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf Not serverstring = String.Empty Then
                AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM AppendTo1: " & ex.ToString)
        End Try
        If Not MDBstring = String.Empty Then
            ' The connection is closed after appending, whatever the earlier steps did. Any use of
            ' cnn1 or sqlConn after this point works on a closed connection.
            MDB_CloseDB(cnn1)
        ElseIf Not dbstring = String.Empty Then
            SQLServer_CloseDB(sqlConn)
        ElseIf Not serverstring = String.Empty Then
            SQLServer_CloseDB(sqlConn)
        End If

        dtFeatureUsage = Nothing
        dtDetailedLogTable = Nothing
        lmstatError = Nothing
    End Sub
    ''' <summary>
    ''' Writes one usage record per dtFeatureUsage row, counting for each how many sessions in
    ''' dtDetailedLogTableAll carry a linger date. It then writes each row of dtDetailedLogTableTmp
    ''' as a detailed user record inside transactions of up to 1000 rows. lmstatError is not read
    ''' here. A failure during the usage phase is logged and ends the method before any detailed row
    ''' is written.
    ''' </summary>
    Private Sub AppendToMDB(ByVal cnn1 As OleDb.OleDbConnection, ByVal dTimeStamp As DateTime, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        Dim dv1 As DataView
        Dim drv1, drv3 As DataRowView
        Dim dv2, dv3 As DataView
        Dim server As String

        Try
            dv1 = New DataView(dtFeatureUsage)
            ' Usage rows are written in PortAtServer then Feature order, not in log order.
            dv1.Sort = "PortAtServer,Feature"
            dv2 = New DataView(dtDetailedLogTableTmp)
            dv3 = New DataView(dtDetailedLogTableAll)
            For Each drv1 In dv1
                ' Rows with an empty Feature are skipped. AppendToSQLServer does not skip them.
                If drv1("Feature").ToString <> "" Then
                    Dim iCountLingering As Integer = 0
                    ' Lingering sessions are counted only for plain feature names, those without "
                    ' @ ", that have an available count.
                    If InStr(drv1("Feature").ToString, " @ ") = 0 And drv1("AvailableLicences").ToString <> "" Then
                        ' Matches sessions on the same PortAtServer whose feature equals this one
                        ' or continues with " @ ". For "CAD 2" both "CAD 2" and "CAD 2 @ x" count.
                        ' Single quotes in the feature are doubled for the filter syntax, but
                        ' PortAtServer is inserted as it is.
                        dv3.RowFilter = "PortAtServer LIKE '" & drv1("PortAtServer").ToString & "' AND (Feature LIKE '" & drv1("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drv1("Feature").ToString.Replace("'", "''") & " @ *')"
                        For Each drv3 In dv3
                            If IsDate(drv3("LingerDate")) Then
                                iCountLingering = iCountLingering + 1
                            End If
                        Next
                    End If
                    ' The server name is the text between the first "@" and the next ",".
                    ' "5054@lic1,lic2" gives "lic1". A value without "@" throws, and the outer
                    ' Catch ends the whole append.
                    server = drv1("PortAtServer").ToString.Split("@")(1).Split(",")(0)
                    ' Each usage record is stamped with its own snapshot time, not with the run
                    ' time passed in.
                    dTimeStamp = CDate(drv1("DateTime"))
                    ' Format 1 logs give no used count: it is stored as 0.
                    If drv1("AvailableLicences").ToString <> "" Then
                        ' Val returns 0 for empty or non-numeric text, so a missing used count is
                        ' stored as 0 instead of throwing.
                        MDB_AddToLog(cnn1, server, dTimeStamp, drv1("Feature").ToString, CInt(drv1("AvailableLicences")), CInt(Val(drv1("UsedLicences").ToString)), iCountLingering)
                    Else
                        MDB_AddToLog(cnn1, server, dTimeStamp, drv1("Feature").ToString, 0, CInt(drv1("UsedLicences")), 0)
                    End If
                End If
            Next

            ' Detailed rows are written in transactions of up to 1000 rows. Usage records above
            ' are written outside any transaction.
            Dim transaction1 As OleDb.OleDbTransaction = cnn1.BeginTransaction()

            Try
                Dim i As Long = 0
                For Each drv2 As DataRowView In dv2
                    i += 1
                    ' The commit happens before the row that reaches a multiple of 1000 is
                    ' written. With 2500 rows, rows 1–999 go in the first transaction, 1000–1999
                    ' in the second and 2000–2500 in the last commit.
                    If i Mod 1000 = 0 Then

                        transaction1.Commit()
                        transaction1 = cnn1.BeginTransaction()
                    End If
                    If IsDBNull(drv2("Licenses")) Or drv2("Licenses").ToString = "" Then
                        ' An empty or null licence count is written back into the source table as
                        ' 0 before CInt reads it.
                        drv2("Licenses") = 0
                    End If
                    If drv2("LicenseSystem").ToString = "RLM" Then
                        dTimeStamp = CDate(drv2("SnapShotDate"))
                    End If
                    ' Only rows with an empty Reserved column are written. Rows built by rlm never
                    ' set Reserved, so all of them pass this test.
                    If drv2("Reserved").ToString = "" Then
                        If drv2("LingerDate").ToString = "" Then
                            ' Sessions without a linger date get 1 Jan 1970 as their linger value.
                            MDB_AddDetailedUserLog(cnn1, transaction1, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, CDate(drv2("SnapShotDate")), New DateTime(1970, 1, 1, 0, 0, 0), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")))
                        Else
                            MDB_AddDetailedUserLog(cnn1, transaction1, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, CDate(drv2("SnapShotDate")), CDate(drv2("LingerDate")), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")))
                        End If
                    End If
                Next
                transaction1.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in RLM AppendToMDB Rollback: " & ex.ToString)
                ' The rollback undoes only the current batch. Batches committed earlier stay in
                ' the database.
                transaction1.Rollback()
            End Try
        Catch ex As Exception

            ErrLog(Now() & " Error in RLM AppendToMDB: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same two phases as AppendToMDB. Before the detailed rows, it checks four lookup tables for
    ''' emptiness and passes the results to every detailed write. Non-"RLM" rows are stamped with
    ''' the current dTimeStamp instead of their own snapshot date. lmstatError is not read here
    ''' either.
    ''' </summary>
    Private Sub AppendToSQLServer(ByVal sqlConn As SqlConnection, ByVal dTimeStamp As DateTime, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        Dim dv1 As DataView
        Dim drv1, drv3 As DataRowView
        Dim dv2, dv3 As DataView
        Dim server As String

        Dim USERNAMES As Boolean
        Dim HOSTNAMES As Boolean
        Dim SERVERNAMES As Boolean
        Dim SL_APPN As Boolean


        Dim command As SqlCommand
        Dim transaction1 As SqlClient.SqlTransaction

        Try
            dv1 = New DataView(dtFeatureUsage)
            dv1.Sort = "PortAtServer,Feature"
            dv2 = New DataView(dtDetailedLogTableTmp)
            dv3 = New DataView(dtDetailedLogTableAll)
            For Each drv1 In dv1
                ' Unlike AppendToMDB, rows with an empty Feature are not skipped. The usage loop
                ' is otherwise the same.
                Dim iCountLingering As Integer = 0
                If InStr(drv1("Feature").ToString, " @ ") = 0 And drv1("AvailableLicences").ToString <> "" Then
                    dv3.RowFilter = "PortAtServer LIKE '" & drv1("PortAtServer").ToString & "' AND (Feature LIKE '" & drv1("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drv1("Feature").ToString.Replace("'", "''") & " @ *')"
                    For Each drv3 In dv3
                        If IsDate(drv3("LingerDate")) Then
                            iCountLingering = iCountLingering + 1
                        End If
                    Next
                End If
                server = drv1("PortAtServer").ToString.Split("@")(1).Split(",")(0)
                dTimeStamp = CDate(drv1("DateTime"))
                ' Format 1 logs give no used count: it is stored as 0.
                If drv1("AvailableLicences").ToString <> "" Then
                    SQLServer_AddToLog(sqlConn, server, dTimeStamp, drv1("Feature").ToString, CInt(drv1("AvailableLicences")), CInt(Val(drv1("UsedLicences").ToString)), iCountLingering)
                Else
                    SQLServer_AddToLog(sqlConn, server, dTimeStamp, drv1("Feature").ToString, 0, CInt(drv1("UsedLicences")), 0)
                End If
            Next

            command = New SqlClient.SqlCommand

            ' All detailed writes share one command object, whose Transaction must be the
            ' connection's current transaction, so it is reassigned after each batch commit below.
            ' ReadUncommitted also applies to the probe queries.
            transaction1 = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            command.Transaction = transaction1
            command.Connection = sqlConn

            Try
                command.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                ' ExecuteScalar returns Nothing when the query yields no row, so each flag is True
                ' only when its table is empty. The four flags are read once and passed unchanged
                ' to every detailed write.
                USERNAMES = command.ExecuteScalar Is Nothing
                command.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                HOSTNAMES = command.ExecuteScalar Is Nothing
                command.CommandText = "SELECT TOP(1) * FROM tblAppName"
                SL_APPN = command.ExecuteScalar Is Nothing
                command.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                SERVERNAMES = command.ExecuteScalar Is Nothing

                Dim i As Long = 0
                For Each drv2 As DataRowView In dv2
                    i += 1
                    ' Same 1000-row batching as AppendToMDB. Without reassigning
                    ' command.Transaction, the next command would run outside the new transaction
                    ' and fail.
                    If i Mod 1000 = 0 Then
                        transaction1.Commit()
                        transaction1 = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
                        command.Transaction = transaction1
                    End If
                    If IsDBNull(drv2("Licenses")) Or drv2("Licenses").ToString = "" Then
                        drv2("Licenses") = 0
                    End If
                    If drv2("LicenseSystem").ToString = "RLM" Then
                        ' dTimeStamp follows the last "RLM" row or usage row seen, so a non-"RLM"
                        ' row gets whichever of those came last before it.
                        dTimeStamp = CDate(drv2("SnapShotDate"))
                    End If
                    If drv2("Reserved").ToString = "" Then
                        If drv2("LingerDate").ToString = "" Then
                            If drv2("LicenseSystem").ToString = "RLM" Then
                                ' "RLM" rows use their own SnapShotDate, while other rows use
                                ' dTimeStamp. Sessions without a linger date get 1 Jan 1970, as in
                                ' AppendToMDB.
                                SQLServer_AddDetailedUserLog(sqlConn, command, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, CDate(drv2("SnapShotDate")), New DateTime(1970, 1, 1, 0, 0, 0), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")), USERNAMES, HOSTNAMES, SL_APPN, SERVERNAMES)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, command, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, dTimeStamp, New DateTime(1970, 1, 1, 0, 0, 0), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")), USERNAMES, HOSTNAMES, SL_APPN, SERVERNAMES)
                            End If
                        Else
                            If drv2("LicenseSystem").ToString = "RLM" Then
                                SQLServer_AddDetailedUserLog(sqlConn, command, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, CDate(drv2("SnapShotDate")), CDate(drv2("LingerDate")), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")), USERNAMES, HOSTNAMES, SL_APPN, SERVERNAMES)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, command, drv2("Server").ToString, drv2("Feature").ToString, drv2("UserName").ToString, drv2("UserHost").ToString, dTimeStamp, CDate(drv2("LingerDate")), CDate(drv2("CheckedOutDate")), drv2("LicHandle").ToString, CInt(drv2("Licenses")), USERNAMES, HOSTNAMES, SL_APPN, SERVERNAMES)
                            End If
                        End If
                    End If
                Next
                transaction1.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in RLM AppendToSQLServer Rollback: " & ex.ToString)
                ' As in AppendToMDB, only the batch in progress is rolled back.
                transaction1.Rollback()
            End Try
        Catch ex As Exception

            ErrLog(Now() & " Error in RLM AppendToSQLServer: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shifts each character code by 128: codes below 128 go up by 128 and codes above 128 go down
    ''' by 128. Applying it twice restores such text, and it is used to read the stored SMTP
    ''' password. Mid assignment replaces the character in place, so the result keeps the input's
    ''' length.
    ''' </summary>
    Private Function SimpleCrypt(ByVal Text As String) As String
        Dim sTmp As String = ""
        Dim Char_Pos As Integer
        For Char_Pos = 1 To Len(Text)
            If Asc(Mid(Text, Char_Pos, 1)) < 128 Then
                sTmp = (Asc(Mid(Text, Char_Pos, 1)) + 128)
            ElseIf Asc(Mid(Text, Char_Pos, 1)) > 128 Then
                sTmp = (Asc(Mid(Text, Char_Pos, 1)) - 128)
            End If
            Mid(Text, Char_Pos, 1) = Chr(sTmp)
        Next Char_Pos
        SimpleCrypt = Text
    End Function
    ''' <summary>
    ''' Returns the first IPv4 address the DNS lookup yields, or "" when there is none. Only a
    ''' SocketException is caught here, while GetIPv6 catches every exception.
    ''' </summary>
    Public Function GetIPv4(ByVal host As String) As String
        Try
            For Each address As System.Net.IPAddress In System.Net.Dns.GetHostEntry(host).AddressList
                If address.AddressFamily.ToString() = "InterNetwork" Then
                    Return address.ToString()
                End If
            Next
        Catch ex As System.Net.Sockets.SocketException
            Return ("")
        End Try

        Return ("")
    End Function
    ''' <summary>
    ''' Returns the first IPv6 address the DNS lookup yields, or "" when there is none or the lookup
    ''' throws anything.
    ''' </summary>
    Public Function GetIPv6(ByVal host As String) As String
        Try
            For Each address As System.Net.IPAddress In System.Net.Dns.GetHostEntry(host).AddressList
                If address.AddressFamily.ToString() = "InterNetworkV6" Then
                    Return address.ToString()
                End If
            Next
        Catch ex As Exception
            Return ("")
        End Try

        Return ("")
    End Function
    ''' <summary>
    ''' Pings the user host of every session with a linger date and records "OK" or "ERR" for each
    ''' one. The result goes to the OLE DB file when cnn1 is set, otherwise to SQL Server when
    ''' sqlConn is set. It uses the class connection fields, so it works only while rlm's connection
    ''' is open. A row with a null CheckedOutDate throws in CDate, the Catch logs it, and the
    ''' remaining rows are not pinged.
    ''' </summary>
    Private Sub PingHosts(ByVal dtDetailedLogTable As DataTable)
        Dim dv As DataView
        Dim drv As DataRowView

        Try
            dv = New DataView(dtDetailedLogTable)
            ' Only sessions with a linger date are pinged.
            dv.RowFilter = "LingerDate Is Not Null"
            DebugLog(Now() & " Number of rows with borrowed licenses: " & dv.Count)
            For Each drv In dv
                Dim bPinged As Boolean = False
                Dim uHost As String = drv("UserHost").ToString
                ' A loop of one attempt. An exception from Ping counts as a failed ping, so
                ' unknown or unreachable hosts are recorded as "ERR".
                For iAttempt As Integer = 1 To 1
                    Try
                        bPinged = My.Computer.Network.Ping(uHost)
                    Catch
                    End Try
                    If bPinged Then
                        Exit For
                    End If
                Next

                Dim vPingStatus As String
                If bPinged Then
                    vPingStatus = "OK"
                Else
                    vPingStatus = "ERR"
                End If

                ' When neither connection is set, the result is computed but not stored.
                If Not IsNothing(cnn1) Then
                    MDB_AddTo_tblPingedHosts(cnn1, drv("Server").ToString, drv("Feature").ToString, drv("UserName").ToString, drv("UserHost").ToString, CDate(drv("CheckedOutDate")), CDate(drv("LingerDate")), CInt(drv("LicHandle")), Now(), vPingStatus)
                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, drv("Server").ToString, drv("Feature").ToString, drv("UserName").ToString, drv("UserHost").ToString, CDate(drv("CheckedOutDate")), CDate(drv("LingerDate")), CInt(drv("LicHandle")), Now(), vPingStatus)
                End If
            Next
            dtDetailedLogTable = Nothing
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM PingHosts: " & ex.ToString)
        End Try
        DebugLog(Now() & " RLM PingHosts output ready")
    End Sub
End Class
