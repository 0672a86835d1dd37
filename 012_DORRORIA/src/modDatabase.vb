Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Database routines shared by the importers: MDB_* work on an Access file through OleDb (Jet),
''' SQLServer_* on SQL Server through SqlClient. Tables and columns are those of db/FlexReport.sql.
''' The table tblUserDetailedLogPrev is shared by the importers; its rows carry LicenseSystem.
''' </summary>
Module modDatabase

    ' ---------------------------------------------------------------- Access (OleDb, Jet)

    Public Function MDB_OpenDB(ByVal sPath As String) As OleDbConnection
        ' Jet 4.0 is a 32-bit provider, so the process must run as 32-bit for this to open; the
        ' connection is returned open and the caller closes it with MDB_CloseDB.
        Dim cnn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sPath)
        cnn.Open()
        Return cnn
    End Function

    Public Sub MDB_CloseDB(ByVal cnn As OleDbConnection)
        ' Nothing is a no-op, so a caller may close a connection that never opened.
        If cnn IsNot Nothing Then cnn.Close()
    End Sub

    Public Sub MDB_AddToLog(ByVal cnn As OleDbConnection, ByVal ServerName As String, ByVal dDateTime As Date, ByVal AppName As String, ByVal MaxLic As Integer, ByVal UsedLic As Integer, ByVal Linger As Integer)
        ' OleDb binds the ? markers by position, not name: the Parameters.Add calls must follow
        ' the column order of the INSERT, and the names are only labels. The command carries no
        ' transaction, so it must not run while one is pending on cnn.
        Dim cmd As New OleDbCommand("INSERT INTO log (ServerName, [DateTime], AppName, MaxLic, UsedLic, Linger) VALUES (?, ?, ?, ?, ?, ?)", cnn)
        cmd.Parameters.Add("@ServerName", OleDbType.VarWChar).Value = ServerName
        cmd.Parameters.Add("@DateTime", OleDbType.Date).Value = dDateTime
        cmd.Parameters.Add("@AppName", OleDbType.VarWChar).Value = AppName
        cmd.Parameters.Add("@MaxLic", OleDbType.Integer).Value = MaxLic
        cmd.Parameters.Add("@UsedLic", OleDbType.Integer).Value = UsedLic
        cmd.Parameters.Add("@Linger", OleDbType.Integer).Value = Linger
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub MDB_AddDetailedUserLog(ByVal cnn As OleDbConnection, ByVal trans As OleDbTransaction, ByVal ServerName As String, ByVal AppName As String, ByVal UserName As String, ByVal UserHost As String, ByVal DateField As Date, ByVal LingerDate As Date, ByVal CheckedOutDate As Date, ByVal LicHandle As String, ByVal Licenses As Integer)
        ' The parameters follow the column list, not the argument order, so AppName comes after
        ' UserName and UserHost. trans must be the transaction pending on cnn, or Nothing when
        ' there is none.
        Dim cmd As New OleDbCommand("INSERT INTO tblUserDetailedLog (ServerName, UserName, UserHost, AppName, DateField, LingerDate, CheckedOutDate, LicHandle, Licenses) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", cnn, trans)
        cmd.Parameters.Add("@ServerName", OleDbType.VarWChar).Value = ServerName
        cmd.Parameters.Add("@UserName", OleDbType.VarWChar).Value = UserName
        cmd.Parameters.Add("@UserHost", OleDbType.VarWChar).Value = UserHost
        cmd.Parameters.Add("@AppName", OleDbType.VarWChar).Value = AppName
        cmd.Parameters.Add("@DateField", OleDbType.Date).Value = DateField
        cmd.Parameters.Add("@LingerDate", OleDbType.Date).Value = LingerDate
        cmd.Parameters.Add("@CheckedOutDate", OleDbType.Date).Value = CheckedOutDate
        ' The handle arrives as text; empty text becomes NULL through DbValue, and any other text
        ' goes to the Integer column unchanged.
        cmd.Parameters.Add("@LicHandle", OleDbType.Integer).Value = DbValue(LicHandle)
        cmd.Parameters.Add("@Licenses", OleDbType.Integer).Value = Licenses
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub MDB_AddDeniedUserLog(ByVal cnn As OleDbConnection, ByVal UserName As String, ByVal HostName As String, ByVal AppName As String, ByVal FirstDenial As Date, ByVal LastDenial As Date, ByVal OutDate As Date, ByVal Denials As Integer)
        ' [OUT] is bracketed so the name is read as a column, and OutDate fills it; positions
        ' follow the column list. No transaction, as in MDB_AddToLog.
        Dim cmd As New OleDbCommand("INSERT INTO tblDeniedUserLog (UserName, HostName, AppName, FirstDenial, LastDenial, [OUT], Denials) VALUES (?, ?, ?, ?, ?, ?, ?)", cnn)
        cmd.Parameters.Add("@UserName", OleDbType.VarWChar).Value = UserName
        cmd.Parameters.Add("@HostName", OleDbType.VarWChar).Value = HostName
        cmd.Parameters.Add("@AppName", OleDbType.VarWChar).Value = AppName
        cmd.Parameters.Add("@FirstDenial", OleDbType.Date).Value = FirstDenial
        cmd.Parameters.Add("@LastDenial", OleDbType.Date).Value = LastDenial
        cmd.Parameters.Add("@OUT", OleDbType.Date).Value = OutDate
        cmd.Parameters.Add("@Denials", OleDbType.Integer).Value = Denials
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub MDB_AddTo_tblPingedHosts(ByVal cnn As OleDbConnection, ByVal ServerName As String, ByVal AppName As String, ByVal UserName As String, ByVal UserHost As String, ByVal CheckedOutDate As Date, ByVal LingerDate As Date, ByVal LicHandle As Integer, ByVal PingDate As Date, ByVal PingResult As String)
        ' LicHandle is already an Integer here and skips DbValue, so 0 is stored as 0, not NULL.
        Dim cmd As New OleDbCommand("INSERT INTO tblPingedHosts (ServerName, UserName, UserHost, AppName, CheckedOutDate, LingerDate, LicHandle, PingDate, PingResult) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", cnn)
        cmd.Parameters.Add("@ServerName", OleDbType.VarWChar).Value = ServerName
        cmd.Parameters.Add("@UserName", OleDbType.VarWChar).Value = UserName
        cmd.Parameters.Add("@UserHost", OleDbType.VarWChar).Value = UserHost
        cmd.Parameters.Add("@AppName", OleDbType.VarWChar).Value = AppName
        cmd.Parameters.Add("@CheckedOutDate", OleDbType.Date).Value = CheckedOutDate
        cmd.Parameters.Add("@LingerDate", OleDbType.Date).Value = LingerDate
        cmd.Parameters.Add("@LicHandle", OleDbType.Integer).Value = LicHandle
        cmd.Parameters.Add("@PingDate", OleDbType.Date).Value = PingDate
        cmd.Parameters.Add("@PingResult", OleDbType.VarWChar).Value = PingResult
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>The stored open checkouts, in the column layout of the importers' detailed tables.</summary>
    Public Function MDBGetLogTablePrev(ByVal cnn As OleDbConnection) As System.Data.DataTable
        ' Fill opens cnn itself when it is closed and closes it again; the table takes the aliased
        ' names of sSelectLogTablePrev, not the stored column names.
        Dim dt As New System.Data.DataTable("DetailedLogTable")
        Dim da As New OleDbDataAdapter(sSelectLogTablePrev, cnn)
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>Replaces the stored open checkouts of the license systems in dt by the rows of dt.</summary>
    Public Sub MDBPutLogTablePrev(ByVal cnn As OleDbConnection, ByVal dt As System.Data.DataTable)
        ' The deletes and inserts share one transaction: if any statement throws, the rollback
        ' leaves the stored rows as they were and the error is rethrown. A license system absent
        ' from dt keeps its rows, and an empty dt changes nothing, so clearing a system is left to
        ' MDBClearLogTablePrev.
        Dim trans As OleDbTransaction = cnn.BeginTransaction()
        Try
            ' One command serves first for the deletes, then with new text for the inserts; its
            ' parameters are cleared each time so the positional markers line up.
            Dim cmd As New OleDbCommand("DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem = ?", cnn, trans)
            ' Example: rows of systems A, A and B give two deletes, one for A and one for B, then
            ' three inserts.
            For Each sLicenseSystem As String In LicenseSystems(dt)
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@LicenseSystem", OleDbType.VarWChar).Value = sLicenseSystem
                cmd.ExecuteNonQuery()
            Next
            cmd.CommandText = "INSERT INTO tblUserDetailedLogPrev (ServerName, UserName, UserHost, AppName, DateField, LingerDate, CheckedOutDate, LicHandle, Licenses, CheckedOutDateOrg, LicenseSystem) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
            ' dt must have every column named here, as MDBGetLogTablePrev supplies; a missing one
            ' throws from the row indexer and the transaction rolls back. Only CheckedOutDateOrg
            ' may be absent.
            For Each row As System.Data.DataRow In dt.Rows
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@ServerName", OleDbType.VarWChar).Value = DbValue(row("Server"))
                cmd.Parameters.Add("@UserName", OleDbType.VarWChar).Value = DbValue(row("UserName"))
                cmd.Parameters.Add("@UserHost", OleDbType.VarWChar).Value = DbValue(row("UserHost"))
                cmd.Parameters.Add("@AppName", OleDbType.VarWChar).Value = DbValue(row("Feature"))
                ' Server, Feature and SnapShotDate go back to ServerName, AppName and DateField,
                ' the reverse of the aliases in sSelectLogTablePrev, so a table read there writes
                ' back to the same columns.
                cmd.Parameters.Add("@DateField", OleDbType.Date).Value = DbValue(row("SnapShotDate"))
                cmd.Parameters.Add("@LingerDate", OleDbType.Date).Value = DbValue(row("LingerDate"))
                cmd.Parameters.Add("@CheckedOutDate", OleDbType.Date).Value = DbValue(row("CheckedOutDate"))
                cmd.Parameters.Add("@LicHandle", OleDbType.Integer).Value = DbValue(row("LicHandle"))
                cmd.Parameters.Add("@Licenses", OleDbType.Integer).Value = DbValue(row("Licenses"))
                cmd.Parameters.Add("@CheckedOutDateOrg", OleDbType.Date).Value = CheckedOutDateOrg(row)
                cmd.Parameters.Add("@LicenseSystem", OleDbType.VarWChar).Value = DbValue(row("LicenseSystem"))
                cmd.ExecuteNonQuery()
            Next
            ' Commit comes only after every delete and insert has run.
            trans.Commit()
        Catch
            trans.Rollback()
            Throw
        End Try
    End Sub

    ''' <summary>Deletes the stored open checkouts of one license system.</summary>
    Public Sub MDBClearLogTablePrev(ByVal cnn As OleDbConnection, ByVal sLicenseSystem As String)
        ' Runs outside any transaction, so it must not be called while one is pending on cnn.
        Dim cmd As New OleDbCommand("DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem = ?", cnn)
        cmd.Parameters.Add("@LicenseSystem", OleDbType.VarWChar).Value = sLicenseSystem
        cmd.ExecuteNonQuery()
    End Sub

    ' ---------------------------------------------------------------- SQL Server (SqlClient)

    Public Function SQLServer_OpenDB(ByVal sConnectionString As String) As SqlConnection
        ' Opened here and closed by SQLServer_CloseDB; the caller owns it in between.
        Dim conn As New SqlConnection(sConnectionString)
        conn.Open()
        Return conn
    End Function

    Public Sub SQLServer_CloseDB(ByVal conn As SqlConnection)
        ' Nothing is a no-op here as well.
        If conn IsNot Nothing Then conn.Close()
    End Sub

    Public Sub SQLServer_AddToLog(ByVal conn As SqlConnection, ByVal ServerName As String, ByVal dDateTime As Date, ByVal AppName As String, ByVal MaxLic As Integer, ByVal UsedLic As Integer, ByVal Linger As Integer)
        ' SqlClient binds the @ parameters by name, so here the order of Parameters.Add does not
        ' matter, unlike the OleDb versions.
        Dim cmd As New SqlCommand("INSERT INTO log (ServerName, [DateTime], AppName, MaxLic, UsedLic, Linger) VALUES (@ServerName, @DateTime, @AppName, @MaxLic, @UsedLic, @Linger)", conn)
        cmd.Parameters.Add("@ServerName", SqlDbType.NVarChar, 100).Value = ServerName
        cmd.Parameters.Add("@DateTime", SqlDbType.DateTime).Value = dDateTime
        cmd.Parameters.Add("@AppName", SqlDbType.NVarChar, 100).Value = AppName
        cmd.Parameters.Add("@MaxLic", SqlDbType.Int).Value = MaxLic
        cmd.Parameters.Add("@UsedLic", SqlDbType.Int).Value = UsedLic
        cmd.Parameters.Add("@Linger", SqlDbType.Int).Value = Linger
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Adds one row to tblUserDetailedLog through the caller's command, which carries the open
    ''' transaction. Each flag tells that its lookup table (tblUserDetails, tblHostDetails,
    ''' tblAppName, tblServerNames) was empty when the caller looked; the row's name is then added
    ''' there unless an earlier row of the same batch added it.
    ''' </summary>
    Public Sub SQLServer_AddDetailedUserLog(ByVal conn As SqlConnection, ByVal cmd As SqlCommand, ByVal ServerName As String, ByVal AppName As String, ByVal UserName As String, ByVal UserHost As String, ByVal DateField As Date, ByVal LingerDate As Date, ByVal CheckedOutDate As Date, ByVal LicHandle As String, ByVal Licenses As Integer, ByVal bUserDetailsEmpty As Boolean, ByVal bHostDetailsEmpty As Boolean, ByVal bAppNameEmpty As Boolean, ByVal bServerNamesEmpty As Boolean)
        ' One caller's command serves every row of a batch; its connection is set only when
        ' missing, and the caller must have set its Transaction, because SqlClient refuses a
        ' command without it while a transaction is pending on the connection.
        If cmd.Connection Is Nothing Then cmd.Connection = conn
        ' The lookup inserts run before the detailed row through the same command, so they share
        ' its transaction and are undone with it. Example: two rows for one user with
        ' bUserDetailsEmpty True: the first adds the name, the second finds it and adds nothing.
        If bUserDetailsEmpty Then AddLookupRow(cmd, "tblUserDetails", "UserName", UserName)
        If bHostDetailsEmpty Then AddLookupRow(cmd, "tblHostDetails", "HostName", UserHost)
        If bAppNameEmpty Then AddLookupRow(cmd, "tblAppName", "AppName", AppName)
        If bServerNamesEmpty Then AddLookupRow(cmd, "tblServerNames", "ServerName", ServerName)

        cmd.CommandText = "INSERT INTO tblUserDetailedLog (ServerName, UserName, UserHost, AppName, DateField, LingerDate, CheckedOutDate, LicHandle, Licenses) VALUES (@ServerName, @UserName, @UserHost, @AppName, @DateField, @LingerDate, @CheckedOutDate, @LicHandle, @Licenses)"
        cmd.Parameters.Clear()
        cmd.Parameters.Add("@ServerName", SqlDbType.NVarChar, 100).Value = ServerName
        cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = UserName
        cmd.Parameters.Add("@UserHost", SqlDbType.NVarChar, 100).Value = UserHost
        cmd.Parameters.Add("@AppName", SqlDbType.NVarChar, 100).Value = AppName
        cmd.Parameters.Add("@DateField", SqlDbType.DateTime).Value = DateField
        cmd.Parameters.Add("@LingerDate", SqlDbType.DateTime).Value = LingerDate
        cmd.Parameters.Add("@CheckedOutDate", SqlDbType.DateTime).Value = CheckedOutDate
        ' The text handle is mapped as in MDB_AddDetailedUserLog: empty text becomes NULL.
        cmd.Parameters.Add("@LicHandle", SqlDbType.Int).Value = DbValue(LicHandle)
        cmd.Parameters.Add("@Licenses", SqlDbType.Int).Value = Licenses
        cmd.ExecuteNonQuery()
        ' Clearing after the insert gives the caller's next use of cmd a command with no leftover
        ' parameters.
        cmd.Parameters.Clear()
    End Sub

    Private Sub AddLookupRow(ByVal cmd As SqlCommand, ByVal sTable As String, ByVal sColumn As String, ByVal sName As String)
        ' Table and column names are pasted into the SQL, so only the fixed names from
        ' SQLServer_AddDetailedUserLog belong here; the name itself goes as a parameter. The NOT
        ' EXISTS guard makes the insert a no-op when the name is already present.
        cmd.CommandText = "INSERT INTO " & sTable & " (" & sColumn & ") SELECT @Name WHERE NOT EXISTS (SELECT 1 FROM " & sTable & " WHERE " & sColumn & " = @Name)"
        cmd.Parameters.Clear()
        cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = sName
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub SQLServer_AddDeniedUserLog(ByVal conn As SqlConnection, ByVal UserName As String, ByVal HostName As String, ByVal AppName As String, ByVal FirstDenial As Date, ByVal LastDenial As Date, ByVal OutDate As Date, ByVal Denials As Integer)
        ' [OUT] is bracketed so it reads as a column. Runs without a transaction, so it cannot be
        ' used while one is pending on conn.
        Dim cmd As New SqlCommand("INSERT INTO tblDeniedUserLog (UserName, HostName, AppName, FirstDenial, LastDenial, [OUT], Denials) VALUES (@UserName, @HostName, @AppName, @FirstDenial, @LastDenial, @OUT, @Denials)", conn)
        cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = UserName
        cmd.Parameters.Add("@HostName", SqlDbType.NVarChar, 100).Value = HostName
        cmd.Parameters.Add("@AppName", SqlDbType.NVarChar, 100).Value = AppName
        cmd.Parameters.Add("@FirstDenial", SqlDbType.DateTime).Value = FirstDenial
        cmd.Parameters.Add("@LastDenial", SqlDbType.DateTime).Value = LastDenial
        cmd.Parameters.Add("@OUT", SqlDbType.DateTime).Value = OutDate
        cmd.Parameters.Add("@Denials", SqlDbType.Int).Value = Denials
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub SQLServer_AddTo_tblPingedHosts(ByVal conn As SqlConnection, ByVal ServerName As String, ByVal AppName As String, ByVal UserName As String, ByVal UserHost As String, ByVal CheckedOutDate As Date, ByVal LingerDate As Date, ByVal LicHandle As Integer, ByVal PingDate As Date, ByVal PingResult As String)
        ' LicHandle is an Integer here and is stored as given, 0 included.
        Dim cmd As New SqlCommand("INSERT INTO tblPingedHosts (ServerName, UserName, UserHost, AppName, CheckedOutDate, LingerDate, LicHandle, PingDate, PingResult) VALUES (@ServerName, @UserName, @UserHost, @AppName, @CheckedOutDate, @LingerDate, @LicHandle, @PingDate, @PingResult)", conn)
        cmd.Parameters.Add("@ServerName", SqlDbType.NVarChar, 100).Value = ServerName
        cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = UserName
        cmd.Parameters.Add("@UserHost", SqlDbType.NVarChar, 100).Value = UserHost
        cmd.Parameters.Add("@AppName", SqlDbType.NVarChar, 100).Value = AppName
        cmd.Parameters.Add("@CheckedOutDate", SqlDbType.DateTime).Value = CheckedOutDate
        cmd.Parameters.Add("@LingerDate", SqlDbType.DateTime).Value = LingerDate
        cmd.Parameters.Add("@LicHandle", SqlDbType.Int).Value = LicHandle
        cmd.Parameters.Add("@PingDate", SqlDbType.DateTime).Value = PingDate
        cmd.Parameters.Add("@PingResult", SqlDbType.NVarChar, 100).Value = PingResult
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>The stored open checkouts, in the column layout of the importers' detailed tables.</summary>
    Public Function SQLServer_GetLogTablePrev(ByVal conn As SqlConnection) As System.Data.DataTable
        Dim dt As New System.Data.DataTable("DetailedLogTable")
        ' Uses the same SELECT as the Access version, so both return the same column names and
        ' either can feed the Put routines.
        Dim da As New SqlDataAdapter(sSelectLogTablePrev, conn)
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Replaces the stored open checkouts of the license systems in dt by the rows of dt, inside
    ''' trans when one is given, else in a transaction of its own.
    ''' </summary>
    Public Sub SQLServer_PutLogTablePrev(ByVal conn As SqlConnection, ByVal trans As SqlTransaction, ByVal dt As System.Data.DataTable)
        ' When trans is given, the caller commits or rolls back: this routine only rethrows on
        ' error. Otherwise it opens its own transaction and commits or rolls it back itself.
        Dim ownTrans As SqlTransaction = Nothing
        If trans Is Nothing Then
            ownTrans = conn.BeginTransaction()
            trans = ownTrans
        End If
        Try
            ' First a delete per distinct license system, then an insert for every row, so each
            ' system present in dt ends with exactly the rows of dt; systems absent from dt keep
            ' theirs, and an empty dt changes nothing.
            Dim cmd As New SqlCommand("DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem = @LicenseSystem", conn, trans)
            For Each sLicenseSystem As String In LicenseSystems(dt)
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@LicenseSystem", SqlDbType.NVarChar, 100).Value = sLicenseSystem
                cmd.ExecuteNonQuery()
            Next
            cmd.CommandText = "INSERT INTO tblUserDetailedLogPrev (ServerName, UserName, UserHost, AppName, DateField, LingerDate, CheckedOutDate, LicHandle, Licenses, CheckedOutDateOrg, LicenseSystem) VALUES (@ServerName, @UserName, @UserHost, @AppName, @DateField, @LingerDate, @CheckedOutDate, @LicHandle, @Licenses, @CheckedOutDateOrg, @LicenseSystem)"
            ' Same columns as in the Access version; DbValue turns empty text and DBNull into
            ' NULL, so an empty LicHandle is stored as NULL.
            For Each row As System.Data.DataRow In dt.Rows
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@ServerName", SqlDbType.NVarChar, 100).Value = DbValue(row("Server"))
                cmd.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = DbValue(row("UserName"))
                cmd.Parameters.Add("@UserHost", SqlDbType.NVarChar, 100).Value = DbValue(row("UserHost"))
                cmd.Parameters.Add("@AppName", SqlDbType.NVarChar, 100).Value = DbValue(row("Feature"))
                cmd.Parameters.Add("@DateField", SqlDbType.DateTime).Value = DbValue(row("SnapShotDate"))
                cmd.Parameters.Add("@LingerDate", SqlDbType.DateTime).Value = DbValue(row("LingerDate"))
                cmd.Parameters.Add("@CheckedOutDate", SqlDbType.DateTime).Value = DbValue(row("CheckedOutDate"))
                cmd.Parameters.Add("@LicHandle", SqlDbType.Int).Value = DbValue(row("LicHandle"))
                cmd.Parameters.Add("@Licenses", SqlDbType.Int).Value = DbValue(row("Licenses"))
                cmd.Parameters.Add("@CheckedOutDateOrg", SqlDbType.DateTime).Value = CheckedOutDateOrg(row)
                cmd.Parameters.Add("@LicenseSystem", SqlDbType.NVarChar, 100).Value = DbValue(row("LicenseSystem"))
                cmd.ExecuteNonQuery()
            Next
            If ownTrans IsNot Nothing Then ownTrans.Commit()
        Catch
            If ownTrans IsNot Nothing Then ownTrans.Rollback()
            Throw
        End Try
    End Sub

    ''' <summary>Deletes the stored open checkouts of one license system.</summary>
    Public Sub SQLServer_ClearLogTablePrev(ByVal conn As SqlConnection, ByVal sLicenseSystem As String)
        ' Runs outside any transaction on conn.
        Dim cmd As New SqlCommand("DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem = @LicenseSystem", conn)
        cmd.Parameters.Add("@LicenseSystem", SqlDbType.NVarChar, 100).Value = sLicenseSystem
        cmd.ExecuteNonQuery()
    End Sub

    ' ---------------------------------------------------------------- shared helpers

    ' Port and port@server are not stored in tblUserDetailedLogPrev, so they come back empty.
    Private Const sSelectLogTablePrev As String = "SELECT '' AS PortAtServer, ServerName AS Server, '' AS Port, UserName, UserHost, '' AS Display, AppName AS Feature, DateField AS SnapShotDate, LingerDate, CheckedOutDate, LicHandle, '' AS Reserved, '' AS LicenseType, Licenses, CheckedOutDateOrg, LicenseSystem FROM tblUserDetailedLogPrev"

    ' Nothing, DBNull and empty text are stored as NULL.
    Private Function DbValue(ByVal value As Object) As Object
        ' Any value whose text is empty counts, so an empty string and DBNull both become NULL
        ' while 0 or a date stay as they are. Example: LicHandle "" gives NULL, "26" stays "26".
        If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString = "" Then Return DBNull.Value
        Return value
    End Function

    ' The checkout time the open session had when it was first stored; NULL when the row carries
    ' none (008 adds a stored checkout to the sessions only when this differs from its checkout time).
    Private Function CheckedOutDateOrg(ByVal row As System.Data.DataRow) As Object
        ' The Contains check lets tables built without that column through, giving NULL instead of
        ' a missing-column exception.
        If row.Table.Columns.Contains("CheckedOutDateOrg") AndAlso Not IsDBNull(row("CheckedOutDateOrg")) Then Return row("CheckedOutDateOrg")
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Distinct license systems in first-seen order; DBNull reads as empty text through ToString.
    ''' Contains scans the list, which is only as long as the number of systems.
    ''' </summary>
    Private Function LicenseSystems(ByVal dt As System.Data.DataTable) As System.Collections.Generic.List(Of String)
        Dim lst As New System.Collections.Generic.List(Of String)
        For Each row As System.Data.DataRow In dt.Rows
            If Not lst.Contains(row("LicenseSystem").ToString) Then lst.Add(row("LicenseSystem").ToString)
        Next
        Return lst
    End Function

End Module
