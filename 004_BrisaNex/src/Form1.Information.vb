Imports IO = System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    

    Public Function MakeUSDate(ByVal DateIn As Date) As String
        ' Month comes first, and single-digit months and days are not zero-padded.
        Return DateIn.Month & "/" & DateIn.Day & "/" & DateIn.Year
    End Function

    

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim appRegKey As String
        appRegKey = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
        Dim sDBType As String = My.Computer.Registry.GetValue(appRegKey, "DBType", "")
        Dim sMDB As String = My.Computer.Registry.GetValue(appRegKey, "MDBDBA", "")
        Dim sBkpLoc As String = My.Computer.Registry.GetValue(appRegKey, "MDFDBA", "")
        ' The SQL Server fields come first: the TextChanged handlers of TextBoxMain and
        ' txtSQLBkpLoc save them and DBType again, so DBType is written back as it was read.
        txtServerName.Text = My.Computer.Registry.GetValue(appRegKey, "SQLServerName", "")
        txtDBName.Text = My.Computer.Registry.GetValue(appRegKey, "SQLDBName", "")
        txtUsrId.Text = My.Computer.Registry.GetValue(appRegKey, "SQLDBUserId", "")
        Dim sPwd As String = My.Computer.Registry.GetValue(appRegKey, "SQLDBPwd", "")
        ' The password is stored protected for the current user (txtSQLBkpLoc_TextChanged); a value
        ' that does not unprotect, such as one saved in clear before, is shown as it is.
        Try
            sPwd = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(sPwd), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
        End Try
        txtUsrPwd.Text = sPwd
        TextBoxMain.Text = sMDB
        txtSQLBkpLoc.Text = sBkpLoc
        If sDBType = "MSSQL" Then
            rbtnDBSQL.Checked = True
        Else
            rbtnDBAccess.Checked = True
        End If
        Try
            If sDBType <> "" Then My.Computer.Registry.SetValue(appRegKey, "DBType", sDBType)
        Catch ex As Exception
        End Try
        refreshinfo(True)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        refreshinfo(False)
      
    End Sub

    ''' <summary>
    ''' Fills in what Button2's tooltip names: the file size, the oldest and newest dates of the
    ''' log tables (also into DateTimePicker1/2) and the features list, from the SQL Server or the
    ''' Access database, whichever is selected. With bSilent a failure is only logged.
    ''' </summary>
    Private Sub refreshinfo(ByVal bSilent As Boolean)
        Dim cn As IDbConnection = Nothing
        Try
            Dim dblSize As Double
            If rbtnDBSQL.Checked = True Then
                cn = SQL_OpenDB()
                cn.Open()
                dblSize = ReadRow(cn, "SELECT SUM(CAST(size AS bigint)) * 8192 FROM sys.database_files")(0)
            Else
                If IO.File.Exists(TextBoxMain.Text) = False Then
                    If bSilent = False Then MsgBox("This file doesn't exist:" & vbCrLf & TextBoxMain.Text, MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If
                dblSize = New IO.FileInfo(TextBoxMain.Text).Length
                cn = ADONET_OpenDB(TextBoxMain.Text)
            End If
            LabelFileSize1.Text = "File Size: " & Format(dblSize / 1048576, "0.00") & " MB"

            Dim LogDates() As Object = ReadRow(cn, "SELECT MIN([DateTime]), MAX([DateTime]) FROM log")
            Dim DetailedDates() As Object = ReadRow(cn, "SELECT MIN(DateField), MAX(DateField) FROM tblUserDetailedLog")
            LabelLogData.Text = "Log data from: " & DateRangeText(LogDates)
            LabelDetailedLogData.Text = "Detailed Log data from: " & DateRangeText(DetailedDates)

            ' The pickers take the oldest and the newest date of both tables.
            Dim dtOldest As Object = Nothing
            Dim dtNewest As Object = Nothing
            For Each Dates() As Object In New Object()() {LogDates, DetailedDates}
                If Not IsDBNull(Dates(0)) AndAlso (dtOldest Is Nothing OrElse CDate(Dates(0)) < dtOldest) Then dtOldest = CDate(Dates(0))
                If Not IsDBNull(Dates(1)) AndAlso (dtNewest Is Nothing OrElse CDate(Dates(1)) > dtNewest) Then dtNewest = CDate(Dates(1))
            Next
            If dtOldest IsNot Nothing Then DateTimePicker1.Value = dtOldest
            If dtNewest IsNot Nothing Then DateTimePicker2.Value = dtNewest

            CheckedListBoxApplications.Items.Clear()
            Dim cmd As IDbCommand = cn.CreateCommand()
            cmd.CommandText = "SELECT AppName FROM tblAppName ORDER BY AppName"
            Using rd As IDataReader = cmd.ExecuteReader()
                While rd.Read()
                    CheckedListBoxApplications.Items.Add(rd(0).ToString())
                End While
            End Using
        Catch ex As Exception
            ClsLogError.Save("Unable to update the information", ex.ToString)
            If bSilent = False Then MsgBox("Unable to update the information:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub

    Private Function ReadRow(ByVal cn As IDbConnection, ByVal strSQL As String) As Object()
        Dim cmd As IDbCommand = cn.CreateCommand()
        cmd.CommandText = strSQL
        Using rd As IDataReader = cmd.ExecuteReader()
            rd.Read()
            Dim Values(rd.FieldCount - 1) As Object
            rd.GetValues(Values)
            Return Values
        End Using
    End Function

    Private Function DateRangeText(ByVal Dates() As Object) As String
        If IsDBNull(Dates(0)) Then Return "(no data)"
        Return CDate(Dates(0)).ToShortDateString() & " to " & CDate(Dates(1)).ToShortDateString()
    End Function

    ''' <summary>
    ''' An unopened connection to the SQL Server database named in the SQL Server group box.
    ''' </summary>
    Public Function SQL_OpenDB() As SqlClient.SqlConnection
        Dim csb As New SqlClient.SqlConnectionStringBuilder
        csb.DataSource = txtServerName.Text.Trim
        csb.InitialCatalog = txtDBName.Text.Trim
        If rbtnWinAuth.Checked = True Then
            csb.IntegratedSecurity = True
        Else
            csb.UserID = txtUsrId.Text.Trim
            csb.Password = txtUsrPwd.Text.Trim
        End If
        Return New SqlClient.SqlConnection(csb.ConnectionString)
    End Function

    ''' <summary>
    ''' An open Jet connection to the Access database file strMDBFile.
    ''' </summary>
    Public Function ADONET_OpenDB(ByVal strMDBFile As String) As OleDb.OleDbConnection
        Dim cn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strMDBFile)
        cn.Open()
        Return cn
    End Function

    Public Sub ADONET_CloseDB(ByVal cn As OleDb.OleDbConnection)
        If cn IsNot Nothing Then cn.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        OpenFileDialog1.CheckFileExists = True
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBoxMain.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The backup file may not exist yet: ButtonMove_Click creates it.
        OpenFileDialog1.CheckFileExists = False
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBoxBackup.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub CheckBoxDelete_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDelete.CheckedChanged
        ' ButtonMove_Click branches on this text.
        If CheckBoxDelete.Checked = True Then
            ButtonMove.Text = "Delete"
        Else
            ButtonMove.Text = "Move"
        End If
    End Sub

    Private Sub ButtonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub

End Class
