Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Process-wide settings and helpers shared by the whole tool; all fields are global and
''' unsynchronised.
''' </summary>
Module modGlobalVars
    Public bRunQuietly As Boolean 'Does not show error messages
    Public bDetailedLog As Boolean
    Public bDetailedInOutLog As Boolean
    Public iInterval As Integer
    Public sStarttime As String ' Last update time of database
    Public bErrorLog As Boolean
    Public sLogFile As String
    Public sMDBFile As String ' complete path to mdb-file
    Public myTrans As OleDbTransaction
    Public mySQLTrans As SqlTransaction
    Public bFirstErrorInSession As Boolean = True 'we dont need to write version information before every error-message
    Public bDebugLog As Boolean = False

    Public sPingHosts As String 'Hosts to ping.
    Public sHostIPtimes, sHostIPtime As String 'Time(s) host ip used... hhnn
    Public sRegLoc As String = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
    Public sRegLocShort As String = "SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
    Public iHostIPday As Integer 'Day(s) host ip used... dd
    Public dHostIPday As DateTime
    Public strSQLServer As String = String.Empty
    Public strSqlServerWithoutPswd As String = String.Empty
    Public EmailMessage As String = ""
    Public EmailMessageUrgent As String = ""
    Public EmailSentTime As DateTime
    Public EmailSentTimeUrgent As DateTime
    Public EmailInterval As Integer = 0
    Public EmailIntervalUrgent As Integer = 0
    Public EmailIntervalEnabled As Integer = 0
    Public EmailIntervalUrgentEnabled As Integer = 0
    Public EmailFrom As String = ""
    Public EmailTo As String = ""
    Public EmailSubject As String = ""
    Public EmailSubjectUrgent As String = ""
    Public EmailSMTP As String = ""
    Public EmailSMTPCredentials As Integer = 0
    Public EmailSMTPport As Integer = 0
    Public EmailSMTPUserName As String = ""
    Public EmailSMTPPW As String = ""
    Public EmailSSL As Boolean
    Public iPing As Integer = 0


    Public Function MyGetTempPath() As String
        Try
            'The windows default temp folder is too big to be used by flexreport. Users are
            ' recommended to set the folder used for temp for flexreport to a different location.
            ' This is done in the Registry under LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core
            ' using the same initials folder (Search for MyGetTempPath to find where it is being used).

            Dim strTempPath As String = CStr(My.Computer.Registry.GetValue(sRegLoc, "temp", ""))

            ' In VB a string equals Nothing when it is empty too, so a missing key, missing value
            ' or empty "temp" setting all use the system temp folder.
            If strTempPath = Nothing Then
                'use the windows temp folder
                strTempPath = System.IO.Path.GetTempPath
            Else
                'A setting was found in the registry. It should be verified.
                'If the folder does not exist, it should be created.
                strTempPath = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(strTempPath)).TrimEnd("\"c) & "\"

                ' The path now ends in exactly one backslash, so callers append file names
                ' directly; "D:\Temp\FR\\" becomes "D:\Temp\FR\".
                If Not IO.Directory.Exists(strTempPath) Then
                    ' This also creates missing parent folders; a failure here goes to the Catch.
                    IO.Directory.CreateDirectory(strTempPath)
                End If
            End If
            Return strTempPath
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
        ' Callers concatenate this result, so Nothing makes the log file name relative to the
        ' current directory.
        Return Nothing
    End Function

    Public Sub DebugLog(ByVal ErrorMessage As String)
        Try
            If bDebugLog = True Then
                Dim sPath As String = MyGetTempPath()
                ' Append mode creates the file when it does not exist yet.
                My.Computer.FileSystem.WriteAllText(sPath & "FENROTORFlexReportDORRORIADebug.log", ErrorMessage & vbNewLine, True)
            End If
        Catch
            'do nothing
        End Try
    End Sub

    Public Sub ErrLog(ByVal ErrorMessage As String)
        ' This saves occurring errors.
        Try
            If bErrorLog = True Then
                Dim sPath As String = MyGetTempPath()
                ' The flag is cleared only after the header is written, so a failed write tries
                ' the header again on the next error.
                If bFirstErrorInSession = True Then
                    Dim V As Version
                    ' Throws if ProductVersion does not parse, which skips this error's entry.
                    V = New Version(System.Windows.Forms.Application.ProductVersion)
                    My.Computer.FileSystem.WriteAllText(sPath & "FENROTORFlexReport.log", Now() & " FENROTORFlexReport.exe file version: " & V.Major & "." & V.Minor & "." & V.Build & vbNewLine, True)
                    bFirstErrorInSession = False
                End If
                My.Computer.FileSystem.WriteAllText(sPath & "FENROTORFlexReport.log", ErrorMessage & vbNewLine, True)
            End If
        Catch
            'do nothing, we'll reach here likely when the user has specified a file path under which this application doesn't have write access
        End Try
    End Sub

End Module
